' Computes a departing worker's settlement in two phases, both driven by ProcesarCalculoFiniquito.
' The first phase replays a regular payroll through the R-suffixed methods with SueldoMensual
' placed in SueldoDiario. The second phase restores the daily wage and runs the settlement
' sequence. Every method reads and writes one shared CLS_COLLECTION_CONCEPTOS keyed by concept
' code, so later steps depend on what earlier ones left: Totals, Exento and Gravado splits, the
' accumulators PGR1, PGR2, PGR3 and EXEN, and the EX-prefixed cells. A concept flagged Capturado
' takes its amount from Cap1, Cap2 or Cap3 instead of the formula. Each method traps its own
' exceptions, shows them in a message box and lets the run continue with the values already
' written.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_VALVOVIA_fin
    Inherits CLS_VALVOVIA
    'Declaraciones globales
    Private OPERACION As String
    ''' <summary>
    ''' Holds the worker's daily wage while ProcesarCalculoFiniquito temporarily puts SueldoMensual
    ''' into SueldoDiario for the first phase; it is copied back before the settlement methods run.
    ''' </summary>
    Dim _Tsueldodiario As Double

    'Horas Extras
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Splits overtime into exempt and taxed parts against a single cap of five
        ' GetSalarioMinimo_ amounts times a factor. Concept 10 is served first, then 17 from what
        ' 10 left, then 18 from what 10 and 17 left. Every taxed part is added to PGR1, and the
        ' exempt parts reach EXEN at the end. The function assigns no return value; all results
        ' live in the concept objects.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim salariominimo As Double
            Dim factor As Integer
            Dim total_salariominmo As Double
            Dim dias_mes As Integer

            ' Only 10, 11 and EX10 are reset here. EX17 and EX18 keep their incoming values when
            ' 17 or 18 is not captured, and those values are still added into EXEN at the end.
            mCON.Item("10").Total = 0
            mCON.Item("11").Total = 0
            mCON.Item("EX10").Total = 0

            ' The factor depends only on concept 10's hour count, yet it also sets the cap for 17
            ' and 18. Up to 8 hours gives factor 1 and a cap of five minimums; 9 or more gives
            ' factor 2 and a cap of ten.
            factor = IIf(mCON.Item("10").Cap1 < 9, 1, 2)

            If mCON.Item("10").Capturado Then
                ' The Total set below prices each hour at SueldoDiario / 8, doubles it and
                ' multiplies by Cap1 hours. Example: SueldoDiario 400 and Cap1 6 give 50 * 2 * 6 =
                ' 600; with a minimum of 100 the cap is 500.
                salariominimo = GetSalarioMinimo_(mTRA, mPER)

                'Importe exento: 5 salarios minimos por el factor
                total_salariominmo = salariominimo * 5 * factor

                'Horas dobles
                mCON.Item("10").Total = ((mTRA.SueldoDiario / 8) * 2) * mCON.Item("10").Cap1
                'SI SUELDO ORDINARIO ES MENOR O IGUAL AL SALARIO MIMIMO ENTONCES TODO ES EXENTO
                If mTRA.SueldoDiario <= salariominimo Then

                    ' When the daily wage does not exceed the minimum, the whole amount is exempt.
                    ' Gravado becomes 0 and PGR1 is not increased.
                    mCON.Item("EX10").Total = mCON.Item("10").Total
                    mCON.Item("10").Exento = mCON.Item("10").Total
                    mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento

                Else
                    ' Only half of the double-hour pay can be exempt. If that half fits under the
                    ' cap, it is exempt and the other half goes to PGR1. Example: 600 / 2 = 300 <=
                    ' 500, so EX10 = 300 and PGR1 grows by 300.
                    If (mCON.Item("10").Total / 2) <= total_salariominmo Then
                        mCON.Item("EX10").Total = mCON.Item("10").Total / 2

                        mCON.Item("PGR1").Total += (mCON.Item("10").Total / 2)

                        mCON.Item("10").Exento = mCON.Item("10").Total / 2
                        mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento

                    Else
                        ' The half exceeds the cap, so the exemption is clipped to the cap and
                        ' everything above it is taxed. Example: SueldoDiario 1000 and Cap1 8 give
                        ' 2000; the half of 1000 is over a cap of 500, so EX10 = 500 and PGR1
                        ' grows by 1500.
                        mCON.Item("EX10").Total = total_salariominmo

                        mCON.Item("PGR1").Total += (mCON.Item("10").Total - total_salariominmo)

                        mCON.Item("10").Exento = total_salariominmo
                        mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento

                    End If

                End If

            End If

            'Horas triples
            If mCON.Item("11").Capturado Then
                ' Triple hours are priced at SueldoDiario / 8 * 3 per hour and are never exempt,
                ' so the whole Total goes to PGR1. Example: SueldoDiario 400 and Cap1 2 give 300.
                mCON.Item("11").Total = ((mTRA.SueldoDiario / 8) * 3) * mCON.Item("11").Cap1

                mCON.Item("PGR1").Total += mCON.Item("11").Total

                mCON.Item("11").Exento = 0
                mCON.Item("11").Gravado = mCON.Item("11").Total - mCON.Item("11").Exento
            End If

            'LIQUIDACION######################
            'Horas Extras Dobles
            If mCON.Item("17").Capturado Then
                ' Concepts 17 and 18 rebuild the same cap with the factor from concept 10. They
                ' price each Cap1 unit at SueldoDiario * 2, with no division by 8.
                salariominimo = GetSalarioMinimo_(mTRA, mPER)

                'Importe exento: 5 salarios minimos por el factor
                total_salariominmo = salariominimo * 5 * factor

                mCON.Item("17").Total = mTRA.SueldoDiario * 2 * mCON.Item("17").Cap1

                'SI SUELDO ORDINARIO ES MENOR O IGUAL AL SALARIO MIMIMO ENTONCES TODO ES EXENTO
                If mTRA.SueldoDiario <= salariominimo Then

                    mCON.Item("EX17").Total = mCON.Item("17").Total
                    mCON.Item("17").Exento = mCON.Item("17").Total
                    mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento

                Else
                    ' The exempt half of 17 must fit in whatever EX10 left of the cap. Example:
                    ' cap 500, EX10 300 and 17.Total 600 give 300 + 300 > 500, so the else branch
                    ' exempts 200 and taxes 400.
                    If ((mCON.Item("17").Total / 2) + mCON.Item("EX10").Total) <= total_salariominmo Then
                        mCON.Item("EX17").Total = mCON.Item("17").Total / 2

                        mCON.Item("PGR1").Total += (mCON.Item("17").Total / 2)

                        mCON.Item("17").Exento = mCON.Item("17").Total / 2
                        mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento

                    Else
                        ' The room left after concept 10 becomes the exemption for 17, and the
                        ' remainder of 17 is added to PGR1.
                        mCON.Item("EX17").Total = total_salariominmo - mCON.Item("EX10").Total

                        mCON.Item("PGR1").Total += mCON.Item("17").Total - mCON.Item("EX17").Total

                        mCON.Item("17").Exento = total_salariominmo - mCON.Item("EX10").Total
                        mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento

                    End If

                End If

            End If

            ' Concept 18 follows the same pattern. It shares the cap with both earlier exemptions,
            ' so it must stay after 17.
            If mCON.Item("18").Capturado Then
                salariominimo = GetSalarioMinimo_(mTRA, mPER)

                'Importe exento: 5 salarios minimos por el factor
                total_salariominmo = salariominimo * 5 * factor

                mCON.Item("18").Total = mTRA.SueldoDiario * 2 * mCON.Item("18").Cap1

                'SI SUELDO ORDINARIO ES MENOR O IGUAL AL SALARIO MIMIMO ENTONCES TODO ES EXENTO
                If mTRA.SueldoDiario <= salariominimo Then

                    mCON.Item("EX18").Total = mCON.Item("18").Total
                    mCON.Item("18").Exento = mCON.Item("18").Total
                    mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento

                Else
                    ' Example continued: cap 500 with EX10 300 and EX17 200 leaves nothing, so
                    ' EX18 becomes 0 and the whole of 18 goes to PGR1.
                    If ((mCON.Item("18").Total / 2) + mCON.Item("EX10").Total + mCON.Item("EX17").Total) <= total_salariominmo Then
                        mCON.Item("EX18").Total = mCON.Item("18").Total / 2

                        mCON.Item("PGR1").Total += (mCON.Item("18").Total / 2)

                        mCON.Item("18").Exento = mCON.Item("18").Total / 2
                        mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento

                    Else
                        mCON.Item("EX18").Total = total_salariominmo - mCON.Item("EX10").Total - mCON.Item("EX17").Total

                        mCON.Item("PGR1").Total += mCON.Item("18").Total - mCON.Item("EX18").Total

                        mCON.Item("18").Exento = total_salariominmo - mCON.Item("EX10").Total - mCON.Item("EX17").Total
                        mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento

                    End If

                End If

            End If

            'PARA EL CASO DE MEXICO
            mCON.Item("EXEN").Total += mCON.Item("EX10").Total
            ' EXEN is increased rather than assigned, so exempt amounts that other methods add
            ' during the run are preserved.
            mCON.Item("EXEN").Total += mCON.Item("EX17").Total
            mCON.Item("EXEN").Total += mCON.Item("EX18").Total
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Prices proportional vacations as concept 20A, which is always fully taxed. A captured
        ' 20A uses Cap1 as days at SueldoDiario, or else Cap2 as an amount. Otherwise, keys other
        ' than F09 accrue days from the balance plus the yearly entitlement since the last
        ' anniversary, while F09 reads days from FactoresDiferentes. The resulting day count is
        ' passed on to concept 21.
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anio_ant As Double
            Dim dias_vac_aniversario As Double
            Dim dias_vaciones_anuales As Double
            Dim dias_acumulados As Integer
            Dim fecha_aniversario As DateTime
            Dim dias_diferencia As Double
            Dim vaca_ant As Double
            Dim ldtVacacionesDif As DataTable
            Dim ldrRowVacacionesDif As DataRow
            Dim Years As Integer
            If mCON.Item("20A").Capturado Then
                If mCON.Item("20A").Cap1 <> 0 Then
                    ' Example: Cap1 of 5 days at SueldoDiario 400 gives 2000. Cap2 is taken as a
                    ' finished amount only when Cap1 is 0.
                    mCON.Item("20A").Total = mCON.Item("20A").Cap1 * mTRA.SueldoDiario
                ElseIf mCON.Item("20A").Cap2 <> 0 Then
                    mCON.Item("20A").Total = mCON.Item("20A").Cap2
                Else
                    mCON.Item("20A").Total = 0
                End If
                ' A captured vacation amount is entirely taxable, so all of it is added to PGR1.
                mCON.Item("PGR1").Total += mCON.Item("20A").Total
                mCON.Item("20A").Exento = 0
                mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The starting balance is the number of vacation days still owed, looked up by
                    ' the trimmed worker key.
                    vaca_ant = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRA.Clave.Trim)

                    fecha_aniversario = fnUltimoAniversario(mTRA.FechaIngreso)

                    ' If the leaving date falls before the anniversary from fnUltimoAniversario,
                    ' the count starts one year earlier.
                    If mTRA.FechaBaja < fecha_aniversario Then fecha_aniversario = DateAdd(DateInterval.Year, -1, fecha_aniversario)

                    ' Both ends are counted, so leaving on the anniversary day itself gives 1 day.
                    dias_acumulados = DateDiff(DateInterval.Day, fecha_aniversario, mTRA.FechaBaja) + 1

                    dias_diferencia = mTRA.PrestacionVacaciones / 365
                    dias_vaciones_anuales = vaca_ant
                    ' Days owed are the balance plus PrestacionVacaciones / 365 per accrued day.
                    ' Example: balance 3, PrestacionVacaciones 12 and 91 days give 3 + 12 / 365 *
                    ' 91 ≈ 5.99 days, which is about 2396.71 at SueldoDiario 400.
                    dias_vac_aniversario = dias_vaciones_anuales + (dias_diferencia * dias_acumulados)

                    anio_ant = dias_vac_aniversario * mTRA.SueldoDiario

                    mCON.Item("20A").Cap1 = dias_vac_aniversario
                    mCON.Item("20A").Total = anio_ant
                    mCON.Item("PGR1").Total += anio_ant
                    mCON.Item("20A").Exento = 0
                    mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    'Años trabajados
                    Years = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' The inclusive day count becomes whole years through Math.Round, which rounds
                    ' halves to even. Example: 1001 days / 365 = 2.74 becomes 3. Any result below
                    ' 1 is raised to 1 before the table lookup.
                    Years = Math.Round(Years / 365)
                    Years = Convert.ToInt32(Decimal.Truncate(Years))
                    Years = IIf(Years <= 0, 1, Years)

                    dias_vac_aniversario = 0
                    ' Only the first row's VACACIONES_DIF is read. A DBNull yields 0 days, and a
                    ' Nothing table leaves the days at 0. The code reads Rows(0), so the table is
                    ' expected to hold at least one row.
                    ldtVacacionesDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Years)
                    If Not ldtVacacionesDif Is Nothing Then
                        ldrRowVacacionesDif = ldtVacacionesDif.Rows(0)
                        dias_vac_aniversario = IIf(Not IsDBNull(ldrRowVacacionesDif("VACACIONES_DIF")), ldrRowVacacionesDif("VACACIONES_DIF"), 0)
                    End If

                    ' Unlike the other two paths, the F09 path sets the split but adds nothing to
                    ' PGR1.
                    mCON.Item("20A").Cap1 = dias_vac_aniversario
                    mCON.Item("20A").Total = dias_vac_aniversario * mTRA.SueldoDiario
                    mCON.Item("20A").Exento = 0
                    mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento

                End If

            End If
            ' Concept 21 receives 20A's days only when it has no days and is not captured. Marking
            ' 21 captured sends p_21_PRIMA_VACACIONAL_FIN_ into its captured branch, so this
            ' method has to run before it.
            If (mCONCEPTOS.Item("21").Cap1 = 0) And mCONCEPTOS.Item("21").Capturado = False Then
                mCONCEPTOS.Item("21").Cap1 = mCON.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    Function p_20A_R_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Repeats the 20A calculation for concepts 20AR and 21R. It differs in that no branch adds
        ' anything to PGR1.
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anio_ant As Double
            Dim dias_vac_aniversario As Double
            Dim dias_vaciones_anuales As Double
            Dim dias_acumulados As Integer
            Dim fecha_aniversario As DateTime
            Dim dias_diferencia As Double
            Dim vaca_ant As Double
            Dim ldtVacacionesDif As DataTable
            Dim ldrRowVacacionesDif As DataRow
            Dim Years As Integer
            If mCON.Item("20AR").Capturado Then
                If mCON.Item("20AR").Cap1 <> 0 Then
                    mCON.Item("20AR").Total = mCON.Item("20AR").Cap1 * mTRA.SueldoDiario
                ElseIf mCON.Item("20AR").Cap2 <> 0 Then
                    mCON.Item("20AR").Total = mCON.Item("20AR").Cap2
                Else
                    mCON.Item("20AR").Total = 0
                End If

                mCON.Item("20AR").Exento = 0
                mCON.Item("20AR").Gravado = mCON.Item("20AR").Total - mCON.Item("20AR").Exento
            Else
                ' Accrual, table lookup and rounding here match p_20A_VacacionesProporcion step
                ' for step, so a change to one normally needs the same change in the other.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    vaca_ant = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRA.Clave.Trim)

                    fecha_aniversario = fnUltimoAniversario(mTRA.FechaIngreso)

                    If mTRA.FechaBaja < fecha_aniversario Then fecha_aniversario = DateAdd(DateInterval.Year, -1, fecha_aniversario)

                    dias_acumulados = DateDiff(DateInterval.Day, fecha_aniversario, mTRA.FechaBaja) + 1

                    dias_diferencia = mTRA.PrestacionVacaciones / 365
                    dias_vaciones_anuales = vaca_ant
                    dias_vac_aniversario = dias_vaciones_anuales + (dias_diferencia * dias_acumulados)

                    anio_ant = dias_vac_aniversario * mTRA.SueldoDiario

                    mCON.Item("20AR").Cap1 = dias_vac_aniversario
                    mCON.Item("20AR").Total = anio_ant
                    mCON.Item("20AR").Exento = 0
                    mCON.Item("20AR").Gravado = mCON.Item("20AR").Total - mCON.Item("20AR").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    'Años trabajados
                    Years = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Years = Math.Round(Years / 365)
                    Years = Convert.ToInt32(Decimal.Truncate(Years))
                    Years = IIf(Years <= 0, 1, Years)

                    dias_vac_aniversario = 0
                    ldtVacacionesDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Years)
                    If Not ldtVacacionesDif Is Nothing Then
                        ldrRowVacacionesDif = ldtVacacionesDif.Rows(0)
                        dias_vac_aniversario = IIf(Not IsDBNull(ldrRowVacacionesDif("VACACIONES_DIF")), ldrRowVacacionesDif("VACACIONES_DIF"), 0)
                    End If

                    mCON.Item("20AR").Cap1 = dias_vac_aniversario
                    mCON.Item("20AR").Total = dias_vac_aniversario * mTRA.SueldoDiario
                    mCON.Item("20AR").Exento = 0
                    mCON.Item("20AR").Gravado = mCON.Item("20AR").Total - mCON.Item("20AR").Exento

                End If

            End If
            ' Passes 20AR's days to 21R under the same rule that links 20A to 21.
            ' ProcesarCalculoFiniquito calls this before p_21_R_PRIMA_VACACIONAL_.
            If (mCONCEPTOS.Item("21R").Cap1 = 0) And mCONCEPTOS.Item("21R").Capturado = False Then
                mCONCEPTOS.Item("21R").Cap1 = mCON.Item("20AR").Cap1
                mCONCEPTOS.Item("21R").Capturado = True
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_R_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPER As CLS_PERIODO = mPERIODO
        Dim mANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        ' Picks the captured or the proportional prima vacacional routine. For a captured 21, it
        ' first stores mTRA.f_pvaca in Cap2 so the captured routine can read it. Concept 21 may
        ' have been marked captured moments earlier by p_20A_VacacionesProporcion.
        Try

            If mCON.Item("21").Capturado Then
                mCON.Item("21").Cap2 = mTRA.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCON, mANUA)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCON, mANUA)

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 30 and splits it against an annual exemption limit, adding the taxed
        ' part to PGR2. The amount comes from captured values, a proportional count of days in the
        ' leaving year, or the F09 table lookup.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim dias_vac As Integer
            Dim aguinaldo As Double
            Dim aguinaldo_proporcion As Double
            Dim TotalAguinaldo As Double
            Dim ldtAusentismo As DataTable
            Dim Faltas As Integer
            Dim strSQL As String
            Dim aDataRowAusentismos() As DataRow
            Dim Years As Integer
            Dim ldtVacacionesDif As DataTable
            Dim ldrRowVacacionesDif As DataRow
            Dim fechaAgui As Date
            ' The counting year comes from FechaBaja, not from the system clock.
            Dim numaguil As Integer = mTRA.FechaBaja.Year
            ' Unlike 20A, a captured Cap1 here is an amount, not a day count; Cap2 is used only
            ' when Cap1 is 0.
            If mCON.Item("30").Capturado Then
                If mCON.Item("30").Cap1 <> 0 Then
                    mCON.Item("30").Total = mCON.Item("30").Cap1
                ElseIf mCON.Item("30").Cap2 <> 0 Then
                    mCON.Item("30").Total = mCON.Item("30").Cap2
                Else
                    mCON.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' The window starts on 1 January of the leaving year. A hire date later than
                    ' that moves the start to the hire date.
                    fechaAgui = New Date(numaguil, 1, 1)
                    If mTRA.FechaIngreso >= fechaAgui Then
                        fechaAgui = mTRA.FechaIngreso
                    End If
                    ' Counts absences of types F, P, X and S from the window start to FechaBaja
                    ' inclusive, one per row. When GetAusentismos returns Nothing, Faltas stays 0.
                    ldtAusentismo = mTRA.GetAusentismos()
                    If Not ldtAusentismo Is Nothing Then
                        strSQL = "(fecha_ausentismo>=#" & Format(fechaAgui, "MM/dd/yyyy") & "#) AND" & _
                                 " (fecha_ausentismo<=#" & Format(mTRA.FechaBaja, "MM/dd/yyyy") & "#) AND" & _
                                 " (tipo_ausentismo IN ('F','P','X','S'))"

                        aDataRowAusentismos = ldtAusentismo.Select(strSQL)
                        Faltas = aDataRowAusentismos.Length
                    End If
                    ' Days are the calendar span minus absences, plus one for the inclusive end. A
                    ' FechaBaja before the window start gives 0. Example: a 180-day span with 2
                    ' absences gives 179 days.
                    dias_vac = DateDiff(DateInterval.Day, fechaAgui, mTRA.FechaBaja)
                    dias_vac = dias_vac - Faltas
                    If mTRA.FechaBaja >= fechaAgui Then
                        dias_vac = dias_vac + 1
                    Else
                        dias_vac = 0
                    End If

                    ' Example continued: PrestacionAguinaldo 15 gives 15 / 365 * 179 ≈ 7.36 days,
                    ' which is about 2942.47 at SueldoDiario 400.
                    aguinaldo_proporcion = mTRA.PrestacionAguinaldo / 365
                    aguinaldo = aguinaldo_proporcion * dias_vac

                    TotalAguinaldo = aguinaldo * mTRA.SueldoDiario

                    mCON.Item("30").Cap1 = aguinaldo_proporcion * dias_vac
                    mCON.Item("30").Total = TotalAguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    'Años trabajados
                    Years = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Years = Math.Round(Years / 365)
                    Years = Convert.ToInt32(Decimal.Truncate(Years))
                    Years = IIf(Years <= 0, 1, Years)
                    dias_vac = 0

                    ' Same lookup as the vacation F09 path, but it reads AGUINALDO_DIF as whole
                    ' days. DBNull gives 0.
                    ldtVacacionesDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Years)
                    If Not ldtVacacionesDif Is Nothing Then
                        ldrRowVacacionesDif = ldtVacacionesDif.Rows(0)
                        dias_vac = IIf(Not IsDBNull(ldrRowVacacionesDif("AGUINALDO_DIF")), ldrRowVacacionesDif("AGUINALDO_DIF"), 0)
                    End If
                    mCON.Item("30").Cap1 = dias_vac
                    mCON.Item("30").Total = dias_vac * mTRA.SueldoDiario
                End If
            End If

            ' The exemption limit is 30 times GetSalarioMinimo_ less the EX30 already accumulated
            ' this year, floored at 0. It applies to captured and calculated totals alike.
            ' Example: minimum 100 with 1000 already exempt leaves 2000.
            TotalAguinaldo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            TotalAguinaldo = TotalAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            TotalAguinaldo = IIf(TotalAguinaldo < 0, 0, TotalAguinaldo)

            ' Example: 2942.47 is above 2000, so 2000 is exempt and 942.47 goes to PGR2. Otherwise
            ' the whole total is exempt and PGR2 grows by 0.
            If mCON.Item("30").Total > TotalAguinaldo Then
                mCON.Item("EX30").Total = TotalAguinaldo
                mCON.Item("PGR2").Total += mCON.Item("30").Total - mCON.Item("EX30").Total

                mCON.Item("30").Exento = TotalAguinaldo
                mCON.Item("30").Gravado = mCON.Item("30").Total - mCON.Item("30").Exento
            Else
                mCON.Item("EX30").Total = mCON.Item("30").Total
                mCON.Item("PGR2").Total += mCON.Item("30").Total - mCON.Item("EX30").Total

                mCON.Item("30").Exento = mCON.Item("30").Total
                mCON.Item("30").Gravado = mCON.Item("30").Total - mCON.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    Function p_30_R_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Mirrors p_30_AguinaldoProporcion for concept 30R, with the same window, absence types,
        ' F09 lookup and annual EX30 limit, and adds its taxed part to PGR2.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim dias_vac As Integer
            Dim aguinaldo As Double
            Dim aguinaldo_proporcion As Double
            Dim TotalAguinaldo As Double
            Dim ldtAusentismo As DataTable
            Dim Faltas As Integer
            Dim strSQL As String
            Dim aDataRowAusentismos() As DataRow
            Dim Years As Integer
            Dim ldtVacacionesDif As DataTable
            Dim ldrRowVacacionesDif As DataRow
            Dim fechaAgui As Date
            Dim numaguil As Integer = mTRA.FechaBaja.Year
            If mCON.Item("30R").Capturado Then
                If mCON.Item("30R").Cap1 <> 0 Then
                    mCON.Item("30R").Total = mCON.Item("30R").Cap1
                ElseIf mCON.Item("30R").Cap2 <> 0 Then
                    mCON.Item("30R").Total = mCON.Item("30R").Cap2
                Else
                    mCON.Item("30R").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    fechaAgui = New Date(numaguil, 1, 1)
                    If mTRA.FechaIngreso >= fechaAgui Then
                        fechaAgui = mTRA.FechaIngreso
                    End If
                    ldtAusentismo = mTRA.GetAusentismos()
                    If Not ldtAusentismo Is Nothing Then
                        strSQL = "(fecha_ausentismo>=#" & Format(fechaAgui, "MM/dd/yyyy") & "#) AND" & _
                                 " (fecha_ausentismo<=#" & Format(mTRA.FechaBaja, "MM/dd/yyyy") & "#) AND" & _
                                 " (tipo_ausentismo IN ('F','P','X','S'))"

                        aDataRowAusentismos = ldtAusentismo.Select(strSQL)
                        Faltas = aDataRowAusentismos.Length
                    End If
                    dias_vac = DateDiff(DateInterval.Day, fechaAgui, mTRA.FechaBaja)
                    dias_vac = dias_vac - Faltas
                    If mTRA.FechaBaja >= fechaAgui Then
                        dias_vac = dias_vac + 1
                    Else
                        dias_vac = 0
                    End If

                    aguinaldo_proporcion = mTRA.PrestacionAguinaldo / 365
                    aguinaldo = aguinaldo_proporcion * dias_vac

                    TotalAguinaldo = aguinaldo * mTRA.SueldoDiario

                    mCON.Item("30R").Cap1 = aguinaldo_proporcion * dias_vac
                    mCON.Item("30R").Total = TotalAguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    'Años trabajados
                    Years = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Years = Math.Round(Years / 365)
                    Years = Convert.ToInt32(Decimal.Truncate(Years))
                    Years = IIf(Years <= 0, 1, Years)
                    dias_vac = 0

                    ldtVacacionesDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Years)
                    If Not ldtVacacionesDif Is Nothing Then
                        ldrRowVacacionesDif = ldtVacacionesDif.Rows(0)
                        dias_vac = IIf(Not IsDBNull(ldrRowVacacionesDif("AGUINALDO_DIF")), ldrRowVacacionesDif("AGUINALDO_DIF"), 0)
                    End If
                    mCON.Item("30R").Cap1 = dias_vac
                    mCON.Item("30R").Total = dias_vac * mTRA.SueldoDiario
                End If
            End If

            TotalAguinaldo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            TotalAguinaldo = TotalAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            TotalAguinaldo = IIf(TotalAguinaldo < 0, 0, TotalAguinaldo)

            ' EX30 is the same cell that p_30_AguinaldoProporcion writes later in
            ' ProcesarCalculoFiniquito, so the value set here is replaced there.
            If mCON.Item("30R").Total > TotalAguinaldo Then
                mCON.Item("EX30").Total = TotalAguinaldo
                mCON.Item("PGR2").Total += mCON.Item("30R").Total - mCON.Item("EX30").Total

                mCON.Item("30R").Exento = TotalAguinaldo
                mCON.Item("30R").Gravado = mCON.Item("30R").Total - mCON.Item("30R").Exento
            Else
                mCON.Item("EX30").Total = mCON.Item("30R").Total
                mCON.Item("PGR2").Total += mCON.Item("30R").Total - mCON.Item("EX30").Total

                mCON.Item("30R").Exento = mCON.Item("30R").Total
                mCON.Item("30R").Gravado = mCON.Item("30R").Total - mCON.Item("30R").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_R_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets the indemnity total for concept 32 without splitting it; c_EXENTOS_INDEMNIZACION_
        ' fills Exento and Gravado later. The daily rate is SueldoDiario, except under key F05,
        ' where Cap3 serves as the rate and captured amounts are ignored.
        Dim mCON As CLS_CONCEPTO
        Try
            mCON = mCONCEPTOS.Item("32")
            If mCON.Capturado And (mFINIQUITO.ClaveFiniquito <> "F05") Then
                If mCON.Cap1 <> 0 Then
                    ' Cap1 is days priced at SueldoDiario. Cap2 or Cap3 is a ready amount, and the
                    ' first nonzero one wins.
                    mCON.Total = mCON.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' The settlement fields are tried in this order: AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. When all are 0,
                    ' neither Cap1 nor Total is touched. Example: IndemnizacionMeses 3 at
                    ' SueldoDiario 400 gives Cap1 90 and Total 36000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCON.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCON.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCON.Cap1 = mFINIQUITO.IndemnizacionMeses * 30 'NO PUEDE SER MENOR A 90 dias
                        mCON.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCON.Cap1 = mFINIQUITO.IndeminizacionDias 'NO PUEDE SER MENOR A 90 dias
                        mCON.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCON.Cap1 = mFINIQUITO.AntiguedadDias
                        mCON.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else
                    ' F05 prices the same fields at Cap3 instead of SueldoDiario, so Cap3 has to
                    ' hold the daily rate beforehand. With AntiguedadMonto, Cap1 becomes the
                    ' amount divided by Cap3.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCON.Cap1 = mFINIQUITO.AntiguedadMonto / mCON.Cap3
                        mCON.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCON.Cap1 = mFINIQUITO.IndemnizacionMeses * 30 'NO PUEDE SER MENOR A 90 dias
                        mCON.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCON.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCON.Cap1 = mFINIQUITO.IndeminizacionDias 'NO PUEDE SER MENOR A 90 dias
                        mCON.Total = mFINIQUITO.IndeminizacionDias * mCON.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCON.Cap1 = mFINIQUITO.AntiguedadDias
                        mCON.Total = mFINIQUITO.AntiguedadDias * mCON.Cap3
                    End If

                End If


            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    'INDEMNIZACION 20 dias por año
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim salario_minimo As Double
        ' Concept 32A uses captured Cap1 or Cap2 as an amount. Otherwise it pays AntiguedadDias
        ' per year of Antiguedad at SueldoDiario. The whole Total joins PGR3 as taxed here, and
        ' c_EXENTOS_INDEMNIZACION_ later replaces Exento and Gravado.
        Try
            mCON = mCONCEPTOS
            salario_minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                ' The division and multiplication by 365 cancel, so Cap1 equals AntiguedadDias *
                ' Antiguedad. Example: 20 days and 4.5 years give 90 days, and Total is 36000 at
                ' SueldoDiario 400.
                mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If
            mCON.Item("PGR3").Total += mCON.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        ' A captured 32B uses Cap1 and then Cap2 as an amount. An uncaptured one keeps the Total
        ' it arrived with. Either way, Total is added to PGR2 and treated as fully taxed.
        Try
            mCON = mCONCEPTOS
            If mCONCEPTOS.Item("32B").Capturado Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If
            mCON.Item("PGR2").Total += mCON.Item("32B").Total
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 33 with the daily rate capped at twice GetSalarioMinimo_. No exemption
        ' is set here; c_EXENTOS_INDEMNIZACION_ decides it later.
        Try
            Dim salario_minimo As Double
            salario_minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A captured Cap1 is a number of days priced at the capped rate; Cap2 is an
                    ' amount used only when Cap1 is 0.
                    If mTRABAJADOR.SueldoDiario > (salario_minimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (salario_minimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Cap1 records PrimaAntiguedad as days per year, while Total also multiplies by
                ' Antiguedad. Example: minimum 100 caps SueldoDiario 400 to 200, and
                ' PrimaAntiguedad 12 with Antiguedad 4.5 gives 200 * 12 * 4.5 = 10800.
                If mTRABAJADOR.SueldoDiario > (salario_minimo * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (salario_minimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim m_conc As CLS_CONCEPTO
        ' Pays out the savings fund as concept 44, fully exempt. The amount is captured Cap1, Cap2
        ' or Cap3, or else saldo 54 plus this run's concept 42. EX44 is assigned here and only
        ' added to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
        Try
            m_conc = mCONCEPTOS.Item("44")
            If m_conc.Capturado Then
                If m_conc.Cap1 <> 0 Then
                    m_conc.Total = m_conc.Cap1
                ElseIf m_conc.Cap2 <> 0 Then
                    m_conc.Total = m_conc.Cap2
                ElseIf m_conc.Cap3 <> 0 Then
                    m_conc.Total = m_conc.Cap3
                Else
                    m_conc.Total = 0
                End If
                m_conc.Exento = m_conc.Total
                mCONCEPTOS.Item("EX44").Total = m_conc.Exento
            Else
                ' When saldo 54 is absent, Total and Exento keep their incoming values and concept
                ' 42 is added on top.
                If Not mSALDOS.Item("54") Is Nothing Then
                    m_conc.Total = mSALDOS.Item("54").Saldo
                    m_conc.Exento = mSALDOS.Item("54").Saldo
                End If
                ' Concept 42 is produced by p_42_FondoAhorro, which ProcesarCalculoFiniquito calls
                ' just before this. Example: saldo 5000 and 42 of 500 give 5500, all of it exempt.
                m_conc.Total += mCONCEPTOS.Item("42").Total
                m_conc.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = m_conc.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim m_conc As CLS_CONCEPTO
        ' Same rules as p_44_LiquidacionFondoAhorroTrabajador, but for concept 44A and saldo 54A;
        ' concept 42 is added here as well.
        Try
            m_conc = mCONCEPTOS.Item("44A")
            If m_conc.Capturado Then
                If m_conc.Cap1 <> 0 Then
                    m_conc.Total = m_conc.Cap1
                ElseIf m_conc.Cap2 <> 0 Then
                    m_conc.Total = m_conc.Cap2
                ElseIf m_conc.Cap3 <> 0 Then
                    m_conc.Total = m_conc.Cap3
                Else
                    m_conc.Total = 0
                End If
                m_conc.Exento = m_conc.Total
                ' EX44 is accumulated here, so after both methods it holds the exempt 44 plus the
                ' exempt 44A.
                mCONCEPTOS.Item("EX44").Total += m_conc.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    m_conc.Total = mSALDOS.Item("54A").Saldo
                    m_conc.Exento = mSALDOS.Item("54A").Saldo
                End If
                m_conc.Total += mCONCEPTOS.Item("42").Total
                m_conc.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += m_conc.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes meal vouchers 45, capped at 30 minimum wages rounded to whole pesos. The exempt
    ''' figure is recorded in EX49, EXEN and concept 45.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim salariominimo As Double
        Dim tope_vales As Double
        Dim rango_de_diasvales As Double
        Dim ValesExentos As Double
        Dim total_vales As Double
        Dim dias_acumulados As Integer
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Dim ValesDespensaAnuales As Double
        Try
            mPER = mPERIODO
            mTRA = mTRABAJADOR

            mCON = mCONCEPTOS
            ' The voucher day count is the sum of the two GetTrabajadorVigente lookups for the
            ' worker, exercise and MesAcumula. Converting it to Integer with CType rounds halves
            ' to even.
            ValesDespensaAnuales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula) + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)


            dias_acumulados = CType(ValesDespensaAnuales, Integer)

            salariominimo = GetSalarioMinimo_(mTRA, mPER)

            tope_vales = salariominimo * 30
            tope_vales = Math.Round(tope_vales, 0)

            ' Concept 45 is reset before any branch, so a worker with no vouchers ends at 0, and
            ' d_53_VALES_DESPENSA_FIN then copies that 0.
            total_vales = 0

            'calculo_vales
            mCON.Item("45").Total = 0
            ' A captured Cap1 is taken as an amount but still goes through the cap and rounding
            ' below.
            If mCON.Item("45").Capturado Then
                total_vales = mCON.Item("45").Cap1

            ElseIf ValesDespensaAnuales <> 0 Then
                ' A first letter S in TipoTrabajador selects ValesDespensaSp; any other letter
                ' selects ValesDespensaCp. Example: SueldoDiario 400, 15 days and a rate of 0.1
                ' give 600.
                If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                    rango_de_diasvales = gPARAMS02.ValesDespensaSp
                    total_vales = (mTRA.SueldoDiario * dias_acumulados) * rango_de_diasvales
                Else
                    rango_de_diasvales = gPARAMS02.ValesDespensaCp
                    total_vales = (mTRA.SueldoDiario * dias_acumulados) * rango_de_diasvales
                End If
            End If

            If Not total_vales = 0 Then
                If total_vales > tope_vales Then total_vales = tope_vales

                ' Rounds to whole units, going up only when the fraction is strictly above .5:
                ' 600.5 stays 600, while 600.6 becomes 601.
                If (total_vales - Convert.ToDouble(Decimal.Truncate(total_vales)) > 0.5) Then
                    total_vales = CDbl(Decimal.Truncate(total_vales) + 1)
                Else
                    total_vales = CDbl(Decimal.Truncate(total_vales))
                End If

                mCON.Item("45").Total = total_vales
                ' total_vales was already capped at the whole-number tope_vales, so this always
                ' picks the total. The full amount is exempt and PGR1 grows by 0.
                ValesExentos = IIf(mCON.Item("45").Total <= tope_vales, mCON.Item("45").Total, tope_vales)

                mCON.Item("EX49").Total = ValesExentos
                mCON.Item("EXEN").Total += mCON.Item("EX49").Total

                mCON.Item("PGR1").Total += (mCON.Item("45").Total - mCON.Item("EX49").Total)

                mCON.Item("45").Exento = ValesExentos
                mCON.Item("45").Gravado = mCON.Item("45").Total - mCON.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim m_concepto As CLS_CONCEPTO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try
            ' A captured 49Y takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise it takes
            ' saldo 64 when present, or keeps its incoming Total. No exempt or taxed split is made
            ' here.
            m_concepto = mCONCEPTOS.Item("49Y")
            mCON = mCONCEPTOS

            If m_concepto.Capturado Then
                If m_concepto.Cap1 <> 0 Then
                    m_concepto.Total = m_concepto.Cap1
                ElseIf m_concepto.Cap2 <> 0 Then
                    m_concepto.Total = m_concepto.Cap2
                ElseIf m_concepto.Cap3 <> 0 Then
                    m_concepto.Total = m_concepto.Cap3
                Else
                    m_concepto.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    m_concepto.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim m_concepto As CLS_CONCEPTO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try
            ' Only a captured 49Z is set, from the first nonzero Cap field. Otherwise Total is
            ' left exactly as received.
            m_concepto = mCONCEPTOS.Item("49Z")
            mCON = mCONCEPTOS

            If m_concepto.Capturado Then
                If m_concepto.Cap1 <> 0 Then
                    m_concepto.Total = m_concepto.Cap1
                ElseIf m_concepto.Cap2 <> 0 Then
                    m_concepto.Total = m_concepto.Cap2
                ElseIf m_concepto.Cap3 <> 0 Then
                    m_concepto.Total = m_concepto.Cap3
                Else
                    m_concepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    'CALCULADO OK ::::: 2013
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim im_gravado As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS
        Dim subsidio As Double
        Dim dif_impuesto As Double
        Dim cuota_fija As Double
        Dim pImpuestoMensual As Double
        Dim tablaImp113, tablaImp114, tablaImp115 As CLS_TABLAS_IMPUESTOS
        Dim mPER As CLS_PERIODO
        Dim Meses As Integer
        Dim Facmes As Double
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        ' Computes the month's tax IMP1 and credit CRED from the tax tables, each net of what was
        ' already accumulated this month. Their difference becomes 51 when positive; a credit
        ' larger than the tax leaves both 51 and 51A at 0. Captured values override each stage.
        Try

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mANU = mANUALES

            Meses = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
            If Meses <= 0 Then Meses = 1

            ' A captured PGR1 is used alone as the taxable base. Otherwise the base is the current
            ' PGR1 plus the PGR1 accumulated earlier in the month from mANUALES.
            If mCON.Item("PGR1").Capturado Then

                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                im_gravado = mCON.Item("PGR1").Total
            Else
                im_gravado = mCON.Item("PGR1").Total + mANU.Item("PGR1").AcumuladoMensual
            End If

            ' The tables are looked up by the base amount; table 113 drives IMP1 and the CuotaFija
            ' of table 115 drives CRED.
            tablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(im_gravado)
            tablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(im_gravado)
            tablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(im_gravado)

            If mCON.Item("IMP1").Capturado Then
                mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
            Else
                Dim lower_limit As Double

                lower_limit = tablaImp113.LimiteInferior

                cuota_fija = tablaImp113.CuotaFija

                Facmes = tablaImp113.Excedente / 100

                ' Example: base 10000, LimiteInferior 9000, Excedente 20 and CuotaFija 1000 give
                ' 1000 * 0.20 + 1000 = 1200. With 300 already accumulated, IMP1 is 900.
                pImpuestoMensual = ((im_gravado - lower_limit) * Facmes) + cuota_fija

                mCON.Item("IMP1").Total = pImpuestoMensual - mANU.Item("IMP1").AcumuladoMensual

            End If

            If mCON.Item("CRED").Capturado Then
                mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
            Else
                dif_impuesto = tablaImp115.CuotaFija
                ' CRED is the table 115 CuotaFija less the CRED already accumulated this month.
                ' Example: 100 with nothing accumulated gives 100, so 51 becomes 900 - 100 = 800.
                mCON.Item("CRED").Total = dif_impuesto - mANU.Item("CRED").AcumuladoMensual
            End If

            ' A positive difference goes to 51. Zero or a negative value goes to 51A and is
            ' cleared by the check below, so both end at 0.
            subsidio = mCON.Item("IMP1").Total - mCON.Item("CRED").Total

            mCON.Item("IMP1").Total = mCON.Item("IMP1").Total
            mCON.Item("CRED").Total = mCON.Item("CRED").Total

            If subsidio > 0 Then
                mCON.Item("51").Total = subsidio
                mCON.Item("51A").Total = 0
            Else
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = subsidio
            End If

            'evalua
            If Not mCON.Item("51A").Total = 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = 0
            End If

            'capturados
            If mCON.Item("51").Capturado Then
                mCON.Item("51").Total = mCON.Item("51").Cap1
                mCON.Item("51A").Total = 0
            End If

            If mCON.Item("51A").Capturado Then
                mCON.Item("51A").Total = mCON.Item("51A").Cap1
                mCON.Item("51").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRA.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            ' Copies concept 45's Total unless 53 is captured. It relies on p_45_ValesDespensa_FIN
            ' having run first, which leaves 45 at 0 when no vouchers apply.
            mCON = mCONCEPTOS
            If mCON.Item("53").Capturado Then

                mCON.Item("53").Total = mCON.Item("53").Cap1
            Else

                mCON.Item("53").Total = mCON.Item("45").Total

            End If

        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function

    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        'Devolucion de Fondo de Ahorro del Trabajador
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim DevACT As Double
        Dim mCONC As CLS_CONCEPTO
        ' The refund is saldo 54 + saldo 54A + twice concept 42 - the 54B already accumulated this
        ' year. Example: 5000 + 5000 + 2 * 500 - 1000 = 10000. The formula runs only when saldo 54
        ' exists; otherwise Total stays as received.
        Try
            DevACT = mANUALES.Item("54B").AcumuladoAnual
            mCONC = mCONCEPTOS.Item("54B")
            mCON = mCONCEPTOS

            If mCONC.Capturado Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCONC.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCON.Item("42").Total * 2) - DevACT
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try
            ' Only a captured 99 is set, from Cap1; otherwise Total keeps its incoming value.
            mCON = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim _mPER As CLS_PERIODO = mPERIODO

            If mCON.Item("99").Capturado Then
                mCON.Item("99").Total = mCON.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCon As CLS_COLLECTION_CONCEPTOS
        Dim diasp As Integer = 0
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Try

            ' Sets DVIG to days worked minus the vacation days already in DVAC, or to Cap1 when
            ' captured. The result is clamped at 0, so c_DVAC must have run before this.
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCon = mCONCEPTOS

            If mCon.Item("DVIG").Capturado Then
                mCon.Item("DVIG").Total = mCon.Item("DVIG").Cap1
            Else
                ' Under PagoConfianza, a worker whose type is not SA in an IsMesFin period is
                ' limited to 15 days. This applies when the period has at least 15 days and more
                ' than 15 were worked. Example: DiasTrabajados 20, DVAC 3 and Dias 16 give 15 - 3
                ' = 12; DiasTrabajados 12 gives 9.
                If gPARAMS02.PagoConfianza Then
                    If mTRA.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin Then
                        If mPER.Dias >= 15 And mTRA.DiasTrabajados > 15 Then
                            mCon.Item("DVIG").Total = 15 - mCon.Item("DVAC").Total
                        Else
                            mCon.Item("DVIG").Total = mTRA.DiasTrabajados() - mCon.Item("DVAC").Total
                        End If
                    Else
                        mCon.Item("DVIG").Total = mTRA.DiasTrabajados() - mCon.Item("DVAC").Total
                    End If
                Else
                    mCon.Item("DVIG").Total = mTRA.DiasTrabajados() - mCon.Item("DVAC").Total
                End If
            End If

            If mCon.Item("DVIG").Total < 0 Then mCon.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mperaux As CLS_PERIODO
        Dim ldtAusentismo As DataTable
        Dim fechaini As DateTime
        Dim fechafinaux As DateTime
        Dim Faltas As Integer
        Dim strSQL As String
        Dim aDataRowAusentismos() As DataRow
        Dim mes As Integer
        Dim year As Integer
        Try
            ' Counts absences in the period's cut range and subtracts them from DVIG, so it has to
            ' run after DVIG is set.
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS
            mperaux = mPERIODO
            mes = mperaux.FechaCorteFinal.Month.ToString - 1
            year = mperaux.FechaCorteFinal.Year.ToString

            If mes <= 0 Then
                mes = 12
                year = year - 1
            End If

            fechaini = ("23/" & mes & "/" & year)

            fechafinaux = ("22/" & mperaux.FechaCorteFinal.Month.ToString() & "/" & mperaux.FechaCorteFinal.Year.ToString())
            ldtAusentismo = mTRA.GetAusentismos()
            If Not ldtAusentismo Is Nothing Then
                ' Absences of types F, I, O, P, R, S and PE between FechaCorteInicial and
                ' FechaCorteFinal inclusive are counted, one per row. When GetAusentismos returns
                ' Nothing, the count stays 0.
                strSQL = "(fecha_ausentismo>=#" & Format(mperaux.FechaCorteInicial, "MM/dd/yyyy") & "#) AND" & _
                                    " (fecha_ausentismo<=#" & Format(mperaux.FechaCorteFinal, "MM/dd/yyyy") & "#) AND" & _
                                    " (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                aDataRowAusentismos = ldtAusentismo.Select(strSQL)
                Faltas = aDataRowAusentismos.Length
            End If

            mCON.Item("DAUS").Total = 0

            'REPARTICION DE DIAS
            mCON.Item("DAUS").Total = Faltas
            ' Example: DVIG 12 with 3 absences leaves 9. More absences than days clamp DVIG to 0,
            ' while DAUS still shows the full count.
            mCON.Item("DVIG").Total -= mCON.Item("DAUS").Total
            If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    'CALCULADO OK ::::: 2013
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim Redondeo As Double
        Dim RGastosMedicos As Double
        Try
            ' Rounds the net pay to whole units and books the cents in REDO, which is added to
            ' DEDU so PERC - DEDU still equals TOTA. Example: PERC 10000.40 and DEDU 2000 give
            ' TOTA 8000, REDO 0.40 and DEDU 2000.40.
            mCON = mCONCEPTOS
            mCON.Item("TOTA").Total = mCON.Item("PERC").Total - mCON.Item("DEDU").Total

            ' Math.Round rounds halves to even, so 8000.5 becomes 8000. A total of 8000.60 becomes
            ' 8001 with REDO -0.40, which lowers DEDU.
            Redondeo = Math.Round(mCON.Item("TOTA").Total, 0)

            RGastosMedicos = mCON.Item("TOTA").Total - Redondeo
            RGastosMedicos = Math.Round(RGastosMedicos, 2)
            mCON.Item("REDO").Total = RGastosMedicos

            mCON.Item("TOTA").Total = Redondeo
            mCON.Item("DEDU").Total += mCON.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim anio_ant As Double
        Dim salario_minimo As Double
        Dim tope_exento As Double
        Dim salario_minimo_anual As Integer
        Dim accumulado_indemnizacion As Double
        Dim acc_indem As Double
        Dim acc_prove As Double
        Dim indem_exento As Double
        Dim anio_ant_exento As Double
        Dim prove_exento As Double
        Try

            ' Seniority is rounded to whole years with banker's rounding: 4.5 gives 4 and 5.5
            ' gives 6. Below 0.5 the limit becomes 0, and nothing is exempt.
            salario_minimo_anual = Math.Round(mTRABAJADOR.Antiguedad, 0)

            salario_minimo = gPARAMS02.SalarioMinimoDf

            ' The limit is 90 times SalarioMinimoDf per rounded year. Example: 100 and 4 years
            ' give 36000.
            tope_exento = salario_minimo * 90 * salario_minimo_anual

            accumulado_indemnizacion = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            acc_indem = mCONCEPTOS.Item("32").Total
            anio_ant = mCONCEPTOS.Item("32A").Total
            acc_prove = mCONCEPTOS.Item("33").Total

            indem_exento = 0
            anio_ant_exento = 0
            prove_exento = 0

            If Not accumulado_indemnizacion <= 0 Then

                ' When the combined 32, 32A and 33 fit under the limit, each is fully exempt.
                If accumulado_indemnizacion <= tope_exento Then
                    indem_exento = acc_indem
                    anio_ant_exento = anio_ant
                    prove_exento = acc_prove

                ElseIf acc_indem >= tope_exento Then
                    ' Indemnity 32 alone uses up the whole limit, so 32A and 33 keep an exempt
                    ' amount of 0.
                    indem_exento = tope_exento

                Else
                    ' Otherwise the limit is consumed in the order 32, 32A, 33. Example: 32 =
                    ' 20000 and 32A = 36000 under a limit of 36000 give 32 exempt 20000, 32A
                    ' exempt 16000 and 33 exempt 0.
                    indem_exento = acc_indem
                    If anio_ant >= tope_exento - indem_exento Then
                        anio_ant_exento = tope_exento - indem_exento
                    Else
                        anio_ant_exento = anio_ant
                        If acc_prove >= tope_exento - indem_exento - anio_ant_exento Then
                            prove_exento = tope_exento - indem_exento - anio_ant_exento
                        Else
                            prove_exento = acc_prove
                        End If
                    End If

                End If
            Else
                ' A combined total of zero or less exempts nothing.
                indem_exento = 0
                anio_ant_exento = 0
                prove_exento = 0
            End If

            ' The exempt amounts are mirrored into EX32, EX32A and EX33 and replace the Exento and
            ' Gravado that earlier methods wrote for 32A.
            mCONCEPTOS.Item("EX32").Total = indem_exento
            mCONCEPTOS.Item("EX32A").Total = anio_ant_exento
            mCONCEPTOS.Item("EX33").Total = prove_exento

            mCONCEPTOS.Item("32").Exento = indem_exento
            mCONCEPTOS.Item("32A").Exento = anio_ant_exento
            mCONCEPTOS.Item("33").Exento = prove_exento

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    Function c_AEBE_APOYO_BECAS_ESTUDIO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Try
            ' AEBE is the R-suffixed net (TOTAR plus CHEQR) minus the final net (TOTA plus CHEQ),
            ' unless captured. Example: TOTAR 9000, CHEQR 0, TOTA 8000 and CHEQ 500 give 500.
            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO

            If mCON.Item("AEBE").Capturado Then
                mCON.Item("AEBE").Total = mCON.Item("AEBE").Cap1
            Else
                mCON.Item("AEBE").Total = mCON.Item("TOTAR").Total + mCON.Item("CHEQR").Total - (mCON.Item("TOTA").Total + mCON.Item("CHEQ").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        ' Runs the full settlement in a fixed order. First come R-suffixed day counts, perceptions
        ' and deductions on the monthly wage. Then come settlement day counts and perceptions,
        ' indemnity exemptions, fund liquidations, tax, deductions and provisions. A second round
        ' of totals and tax follows, ending with AEBE and c_DOS_POR_CIENTO_SN_.
        Try
            With Me
                '###########################################################################################
                ' Calculo de la nomina del mes con el sueldo mensual
                _Tsueldodiario = mTRABAJADOR.SueldoDiario
                ' The first phase prices with SueldoMensual in SueldoDiario; the original is kept
                ' in _Tsueldodiario and restored before the settlement methods. An exception
                ' reaching the outer Catch before the restore leaves SueldoDiario holding the
                ' monthly value on the caller's worker object.
                mTRABAJADOR.SueldoDiario = mTRABAJADOR.SueldoMensual

                .c_DIASF_R_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DPXP_R_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_R_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_R_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_R_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_R_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_R_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_R_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_R_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_R_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_R_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_R_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_R_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_01_R_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The first character of Modo_Operacion selects optional steps: C adds
                ' p_01A_R_AsimiladoSalario in this phase, and A adds IMSS and provisions in the
                ' settlement phase.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    .p_01A_R_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .p_02A_R_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_R_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_R_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_R_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_R_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_R_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_R_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_R_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_R_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02P_R_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_R_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_R_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_R_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_10_R_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_R_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10C_R_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_R_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_R_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_15_R_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_16_R_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_16A_R_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_19_R_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_R_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacations run before p_21_R_PRIMA_VACACIONAL_ because
                ' p_20A_R_VacacionesProporcion may mark 21R as captured with its day count.
                .p_20A_R_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_R_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_22_R_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_R_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_R_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_R_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This writes EX30, which p_30_AguinaldoProporcion writes again in the settlement
                ' phase.
                .p_30_R_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_R_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32B_R_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_42_R_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                .p_43_R_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_45_R_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_R_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The first phase always passes True for the loan flag, whereas the settlement
                ' phase passes the caller's LiqPrestamos.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                .d_53_R_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53A_R_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53B_R_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53C_R_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_R_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54D_R_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_R_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_R_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_R_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_R_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_61_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_R_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_R_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_R_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_R_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_68_R_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO OK 84 DUPLICADO DE GAFETE ::2013
                .d_84_R_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_85_R_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_86_R_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_90_R_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DEDU_R_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_R_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ''
                ''Finiquito iniciando
                ''

                mTRABAJADOR.SueldoDiario = _Tsueldodiario

                ' From here the restored daily wage is in place, so these day counters and all
                ' following amounts use it.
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

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The settlement overtime replaces the regular overtime pricing and feeds EX10,
                ' EX17, EX18, EXEN and PGR1.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_ because it
                ' can mark concept 21 captured with its days.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concepts 32, 32A and 33 must all be set before c_EXENTOS_INDEMNIZACION_ shares
                ' the exemption limit among them.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' p_42_FondoAhorro with F runs before p_44 and p_44A, which add concept 42 to the
                ' fund balances. p_44 assigns EX44 and p_44A adds to it.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Vouchers must be computed before d_53_VALES_DESPENSA_FIN, which copies 45 into
                ' the deduction 53.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'CALCULO OK 51 ISPT :::: 2013 

                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' ISPTProyectaPeriodo selects the tax routine; any value other than 1, 2 or 3
                    ' computes no tax in this pass.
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

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'provision para vacaciones
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'saldo en la cuenta de ahorro para el retiro
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'provision para prima vacacional
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                .c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Totals are rebuilt after deductions and provisions and before
                ' c_49_PREVISION_SOCIAL_. The second pass below then recomputes PERC, EXEN, PGR1
                ' and the tax from the updated concepts.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '######################################
                ' OTRA VEZ

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO OK 51 ISPT :::: 2013 

                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                ' DEDU and CHEQ are recomputed after the second tax run, each time from the
                ' concepts as they currently stand.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")

                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")


                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' AEBE reads the final TOTA and CHEQ, so it has to follow the last
                ' c_CHEQ_NOMINA_ELECTRONICA2_ call.
                .c_AEBE_APOYO_BECAS_ESTUDIO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception

            ' An exception that reaches here skips all remaining steps, and the concepts keep
            ' whatever had been written so far.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try
    End Sub

End Class
