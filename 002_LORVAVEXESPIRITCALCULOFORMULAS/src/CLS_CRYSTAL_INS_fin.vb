' Works out the settlement amounts that an employment termination produces: overtime, Sunday
' premium, proportional vacation and year-end bonus, indemnities, seniority premium, vouchers,
' union and housing deductions, day counts and the final rounded net. Every method reads and
' writes concept objects in a shared CLS_COLLECTION_CONCEPTOS keyed by short codes. Each one sets
' Total and, where it applies, splits it into Exento and Gravado, posts exempt amounts to EX items
' and adds taxable amounts onto PGR1 with +=. ProcesarCalculoFiniquito runs the steps in a fixed
' order because later steps read Totals that earlier ones write, such as DVIG, DVAC, 21, 42, 45
' and EX10. Each method catches its own exceptions and shows a MessageBox, so a failure leaves
' that concept partly computed and the pipeline carries on.
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Inherits the shared payroll calculation methods of CLS_CRYSTAL_INS and adds settlement variants.
''' The members marked Overridable (ISR, incapacity days and unexcused-absence days) can be replaced
''' in a derived class without changing the ProcesarCalculoFiniquito sequence.
''' </summary>
Public Class CLS_CRYSTAL_INS_fin
    Inherits CLS_CRYSTAL_INS
    Private OPERACION As String
    ''' <summary>
    ''' Computes double overtime (10), triple overtime (11) and concepts 17 and 18. The exempt
    ''' portions of 10, 17 and 18 draw on one shared cap, and each step subtracts what the earlier
    ''' ones already used. The taxable parts go onto PGR1. mCONCEPTOSHrs is accepted but not read
    ''' here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                ' Zeroing these first keeps a second run over the same collection from carrying
                ' old amounts forward. 17, 18, EX17 and EX18 are not zeroed here, so when 17 is
                ' not captured, the EX17 read further down still holds whatever value it had
                ' before this method ran.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Cap1 of 10 is the captured hour count. At 9 hours or more, the exempt cap
                ' doubles. When the amount came from Cap2 instead, Cap1 is 0 and Factor stays 1.
                Dim Factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ''''''''''''''''''''''''''''''''''''''CALCULA HORAS EXTRAS DOBLES'''''''''''''''''''''''''''''''''''''''
                If .Item("10").Capturado Then
                    ' Hours times the hourly rate (daily wage over 8) times 2. For example,
                    ' SueldoDiario 400 and Cap1 6 give 50 × 2 × 6 = 600. When Cap1 and Cap2 are
                    ' both non-zero, neither branch runs and Total stays at the 0 set above.
                    If (.Item("10").Cap1 <> 0) And (.Item("10").Cap2 = 0) Then
                        .Item("10").Total = (Trabajador.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    ' With only Cap2 filled in, Cap2 is taken directly as the amount.
                    If (.Item("10").Cap1 = 0) And (.Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Exento_UMA picks which daily base caps the exemption. IIf evaluates both
                    ' arguments before choosing one, so both parameter values are always read.
                    Dim SalarioTope As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap is five days of the chosen base, doubled when Factor is 2. A base of 100
                    ' gives 500, or 1000 with Factor 2.
                    Dim MontoExentoHrsExt As Double = SalarioTope * 5 * Factor
                    ' A worker paid at or below the minimum daily wage gets the whole amount
                    ' exempt. Gravado comes out as 0, and nothing is added to PGR1.
                    If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. With a Total of 600
                        ' and a cap of 500, half is 300, which fits: EX10 is 300 and PGR1 grows by
                        ' 300. With a Total of 1400, half is 700, which exceeds 500: the exempt
                        ' part is 500 and PGR1 grows by 900.
                        If .Item("10").Total / 2 <= MontoExentoHrsExt Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' PGR1 is accumulated with +=, so the taxable share lands on top of
                            ' whatever earlier perception steps already placed there.
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Cap exhausted: exactly the cap is exempt, and all the rest of the
                            ' Total is taxable.
                            .Item("EX10").Total = MontoExentoHrsExt
                            .Item("PGR1").Total += .Item("10").Total - MontoExentoHrsExt
                            .Item("10").Exento = MontoExentoHrsExt
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ''''''''''''''''''''''''''''''''''''''CALCULA HORAS EXTRAS TRIPLES''''''''''''''''''''''''''''''''''''''
                If .Item("11").Capturado Then
                    ' Triple overtime is fully taxable. With SueldoDiario 400 and 2 hours, the
                    ' amount is 50 × 3 × 2 = 300, all of it added to PGR1.
                    .Item("11").Total = (Trabajador.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0.0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '''''''''''''''''''''''''''''''''''''''''Prestacion 17 Prima decimal'''''''''''''''''''''''''''''''''''''''''
                If .Item("17").Capturado Then
                    ' For 17, Cap1 is multiplied by the full daily wage (not the hourly rate)
                    ' times 2. Cap2 alone is again taken as a direct amount.
                    If (.Item("17").Cap1 <> 0) And (.Item("17").Cap2 = 0) Then
                        .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If (.Item("17").Cap1 = 0) And (.Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim SalarioTope As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MontoExentoHrsExt As Double = SalarioTope * 5 * Factor
                    If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' 17 competes with 10 for the same cap. With a cap of 500, EX10 of 300 and
                        ' a 17 Total of 600, half is 300, and 300 + 300 exceeds 500. So EX17
                        ' becomes 500 − 300 = 200 and PGR1 grows by 400.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= MontoExentoHrsExt Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exempt part is whatever cap remains after EX10. The taxable part
                            ' is the Total minus that remainder.
                            .Item("EX17").Total = MontoExentoHrsExt - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = MontoExentoHrsExt - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                '''''''''''''''''''''''''''''''''''''''''Prestacion 18 Prima decimal'''''''''''''''''''''''''''''''''''''''''
                If .Item("18").Capturado Then
                    If (.Item("18").Cap1 <> 0) And (.Item("18").Cap2 = 0) Then
                        .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If (.Item("18").Cap1 = 0) And (.Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim SalarioTope As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MontoExentoHrsExt As Double = SalarioTope * 5 * Factor
                    If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 takes from the same cap after both EX10 and EX17. The order 10, then
                        ' 17, then 18 decides which concept gets the exemption first.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= MontoExentoHrsExt Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = MontoExentoHrsExt - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = MontoExentoHrsExt - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message is shown and the function returns no value. The caller goes on with
            ' whatever totals were already written.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium for concept 19. The Cap2 count of Sundays takes precedence over Cap1. Only
    ''' the Cap1 path checks the exclusion lists and the rest days. The exempt part is the daily
    ''' base times the number of Sundays.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '******************************* Variables de conceptos, periodos y trabajadores ********************
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '****************************************************************************************************

            If (Conceptos.Item("19").Cap1 <> 0) Or (Conceptos.Item("19").Cap2 <> 0) Or (Conceptos.Item("19").Capturado = True) Then

                ' Cap2 present: it is used as the Sunday count without checking worker type,
                ' department, position or rest days.
                If Conceptos.Item("19").Cap2 <> 0 Then
                    ' Sundays × daily wage × the PrimaDominical rate. For example, 2 × 400 × 0.25
                    ' = 200.
                    Conceptos.Item("19").Total = Conceptos.Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim SalarioTope As Double = IIf(Conceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt limit is one daily base per Sunday. With a base of 100 and 2
                    ' Sundays the limit is 200, so the 200 above is fully exempt. At SueldoDiario
                    ' 800 the premium is 400: 200 is exempt and 200 goes to PGR1.
                    If Conceptos.Item("19").Total > (SalarioTope * Conceptos.Item("19").Cap2) Then
                        Conceptos.Item("EX19").Total = SalarioTope * Conceptos.Item("19").Cap2
                        Conceptos.Item("PGR1").Total += (Conceptos.Item("19").Total - (SalarioTope * Conceptos.Item("19").Cap2))
                        Conceptos.Item("19").Exento = SalarioTope * Conceptos.Item("19").Cap2
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    Else
                        Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                        Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    End If
                Else
                    ' With neither Cap1 nor Cap2 set but Capturado true, no branch runs and Total
                    ' keeps its prior value.
                    If Conceptos.Item("19").Cap1 <> 0 Then
                        ' InStr returns the position of the worker's key inside the parameter
                        ' list, and any non-zero position counts as True. On a match, Capturado is
                        ' cleared and the function exits without touching Total, Exento or EX19.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, Trabajador.TipoTrabajador.Trim) Then 'TIPO TRABAJADOR que no paga PD
                            Conceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, Trabajador.ClaveDepartamento.Trim) Then 'DEPARTAMENTO que no paga PD
                            Conceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, Trabajador.ClavePuesto.Trim) Then 'PUESTO que no paga PD
                            Conceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is Sunday gets no premium
                        ' through this path.
                        If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then 'no calcula prima dominical si los dias de descanso son domingos
                            Conceptos.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same formula as the Cap2 path, using Cap1 as the Sunday count.
                        Conceptos.Item("19").Total = Conceptos.Item("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim SalarioTope As Double = IIf(Conceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If Conceptos.Item("19").Total > (SalarioTope * Conceptos.Item("19").Cap1) Then
                            Conceptos.Item("EX19").Total = SalarioTope * Conceptos.Item("19").Cap1
                            Conceptos.Item("PGR1").Total += (Conceptos.Item("19").Total - (SalarioTope * Conceptos.Item("19").Cap1))
                            Conceptos.Item("19").Exento = SalarioTope * Conceptos.Item("19").Cap1
                            Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                        Else
                            Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                            Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                            Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation (20A). It also decides how the vacation premium (21) will be computed
    ''' later. A captured amount is used as given. Otherwise, outside key F09, days accrue from the
    ''' last anniversary; under F09 they come from a table looked up by full years. The resulting
    ''' day count goes to DVAC and can seed 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' Captured: Cap1 is a day count priced at the daily wage. When Cap1 is 0, Cap2 is
            ' taken as the amount.
            If Conceptos.Item("20A").Capturado Then
                If Conceptos.Item("20A").Cap1 = 0 Then
                    Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap2
                Else
                    Conceptos.Item("20A").Total = Conceptos.Item("20A").Cap1 * Trabajador.SueldoDiario
                End If
                ' The captured vacation is fully taxable and is added whole to PGR1.
                Conceptos.Item("PGR1").Total += Conceptos.Item("20A").Total
                Conceptos.Item("20A").Exento = 0.0
                Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento
            Else
                ' Both automatic branches clear 21 so it can be reseeded from the day count below.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Clearing Cap1 and Capturado of 21 lets the block after the If pass its
                    ' checks and copy the new day count into 21.
                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim DiasVacaciones As Double = 0
                    Dim AntiguedadDias As Integer
                    Dim Vacaciones As Double
                    Dim VacacionesTotal As Double
                    Dim VacacionesMonto As Double
                    Dim VacacionesPV As Double
                    ' Start from the last anniversary of FechaIngreso. If the termination date
                    ' falls before it, the previous anniversary applies, so the span never goes
                    ' negative.
                    Dim FechaAniversario As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FechaAniversario Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If
                    ' Inclusive day count. From 1 March to 12 May gives 72 + 1 = 73 days.
                    AntiguedadDias = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1
                    Vacaciones = Trabajador.PrestacionVacaciones / 365
                    VacacionesTotal = DiasVacaciones
                    ' Daily accrual is the annual entitlement over 365. For example, 12 / 365 × 73
                    ' = 2.4 days. At SueldoDiario 400 that is 960.
                    VacacionesTotal += Vacaciones * AntiguedadDias
                    VacacionesMonto = VacacionesTotal * Trabajador.SueldoDiario
                    VacacionesPV = (VacacionesMonto + Conceptos.Item("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count. DVAC and 21 are later fed from this
                    ' value.
                    Conceptos.Item("20A").Cap1 = VacacionesTotal
                    Conceptos.Item("20A").Total = VacacionesMonto
                    Conceptos.Item("PGR1").Total += VacacionesMonto
                    Conceptos.Item("20A").Exento = 0.0
                    Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' F09: 21 is cleared the same way, and days come from a lookup by completed
                    ' years instead of by accrual.
                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim Anios As Integer
                    ' Whole years from the inclusive day span using integer division, with a
                    ' minimum of 1. For example, 800 days gives 800 \ 365 = 2, and 200 days
                    ' becomes 1.
                    Anios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anios = Anios \ 365
                    Anios = IIf(Anios <= 0, 1, Anios)

                    Dim DiasVacaciones As Double = 0

                    ' Only the first row of the returned table is read. An empty table raises on
                    ' Rows(0), and the catch ends the method.
                    Dim mTable As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anios)
                    If Not mTable Is Nothing Then
                        Dim mRow As DataRow = mTable.Rows(0)
                        ' A DBNull VACACIONES_DIF counts as 0 days, which makes Total 0.
                        DiasVacaciones = IIf(Not IsDBNull(mRow("VACACIONES_DIF")), mRow("VACACIONES_DIF"), 0)
                    End If
                    Conceptos.Item("20A").Cap1 = DiasVacaciones
                    Conceptos.Item("20A").Total = DiasVacaciones * Trabajador.SueldoDiario
                    Conceptos.Item("20A").Exento = 0.0
                    Conceptos.Item("20A").Gravado = Conceptos.Item("20A").Total - Conceptos.Item("20A").Exento
                End If

            End If
            ' DVAC receives the vacation days whichever path ran. p_45A_ComplementoVales_FIN_
            ' later adds them into its day count.
            mCONCEPTOS.Item("DVAC").Total = Conceptos.Item("20A").Cap1
            ' Only when 21 is neither captured nor has Cap1 or Cap3 set is it given the vacation
            ' days and marked captured. This makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
            ' path using these days.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = Conceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance (20B) at the daily wage. The balance is either
    ''' captured or read from gdtVACACIONESSALDOS when PagaVac is "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Finiquito As CLS_FINIQUITO = mFINIQUITO
                Dim row() As DataRow
                ' Saldo, Prestacion and Duracion are Integers, so fractional values assigned to
                ' them are rounded to the nearest whole number, with halves going to the even one.
                Dim Saldo As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' Captured: only Cap1 is kept. Cap2 and Cap3 are set to 0 by the assignments
                    ' after the If.
                    Saldo = .Item("20B").Cap1
                Else
                    If Finiquito.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so they cannot break the
                        ' Select filter string. Only the first matching row is used.
                        row = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + Replace(Finiquito.ClaveTrabajador, "'", "''") + "'")
                        If row.Length > 0 Then
                            Saldo = row(0)("SALDO")
                            Prestacion = row(0)("PRESTACION")
                            Duracion = row(0)("DURACION")
                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' These assignments run on every path. With no matching row, or when PagaVac isn't
                ' "SI", all three become 0 and so does Total.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                ' For example, a balance of 5 days at 400 gives 2000. The whole amount is marked
                ' taxable.
                .Item("20B").Total = Saldo * Trabajador.SueldoDiario
                .Item("20B").Exento = 0.0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses the vacation premium routine by whether 21 is captured. p_20A_VacacionesProporcion
    ''' may have set that flag itself when it seeded 21 with the vacation days.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '****************************************************************************************************
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            '****************************************************************************************************
            If Conceptos.Item("21").Capturado Then
                ' The captured path is taken both for a genuine capture and for 21 as seeded from
                ' 20A.
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, Conceptos, mConceptosA)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, mConceptosA)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus (30). It is taken from a capture, prorated over the current year, or looked
    ''' up by years for key F09. Then the exemption is split against a 30-day cap reduced by what
    ''' was already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO

                ' Captured: Cap1, then Cap2, is taken as the amount. With both at 0 the amount is
                ' 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0
                    End If
                Else
                    ' The proration starts on 1 January of the termination year, or on the hire
                    ' date when that is later.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The year start is 1 January of the year of FechaBaja.
                        Dim FechaInicial As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' Hire date inside the termination year: the count starts at hire.
                        If mFINIQUITO.FechaIngreso >= FechaInicial = True Then
                            FechaInicial = mFINIQUITO.FechaIngreso
                        End If
                        Dim mTable As DataTable = Trabajador.GetAusentismos()
                        Dim RowsNa() As DataRow
                        Dim Strfind As String
                        Dim Dias As Integer
                        If Not mTable Is Nothing Then
                            ' DataTable.Select date literals go between # in month/day/year order.
                            ' The range is inclusive at both ends, and only absence types F, P, X
                            ' and S reduce the bonus days.
                            Strfind = "(fecha_ausentismo>=#" + _
                            Format(FechaInicial, "MM/dd/yyyy") + "#)" + _
                            " AND (fecha_ausentismo<=#" + _
                            Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#)" + _
                            " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            ' Each matching row counts as one day. If GetAusentismos returns
                            ' Nothing, Dias stays 0.
                            RowsNa = mTable.Select(Strfind)
                            Dias = RowsNa.Length
                        End If
                        Dim DiasAguinaldo As Integer
                        Dim AguinaldoDia As Double
                        Dim AguinaldoMonto As Double
                        ' Inclusive days minus absences. For example, 1 January to 31 March of a
                        ' non-leap year is 90 days. At PrestacionAguinaldo 15 that gives 15 / 365
                        ' × 90 ≈ 3.699 days, and at 400 per day about 1479.45.
                        DiasAguinaldo = DateDiff(DateInterval.Day, FechaInicial, mFINIQUITO.FechaBaja) + 1
                        DiasAguinaldo = DiasAguinaldo - Dias
                        AguinaldoDia = Trabajador.PrestacionAguinaldo / 365
                        AguinaldoMonto = AguinaldoDia * DiasAguinaldo * Trabajador.SueldoDiario
                        ' Cap1 stores the fractional bonus days and Total stores the amount.
                        .Item("30").Cap1 = AguinaldoDia * DiasAguinaldo
                        .Item("30").Total = AguinaldoMonto

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' F09: full years from the inclusive span via integer division, with a
                        ' minimum of 1, as in p_20A_VacacionesProporcion.
                        Dim Anios As Integer
                        Anios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Anios = Anios \ 365
                        Anios = IIf(Anios <= 0, 1, Anios)

                        Dim DiasVacaciones As Integer = 0

                        Dim mTable As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anios)
                        If Not mTable Is Nothing Then
                            Dim mRow As DataRow = mTable.Rows(0)
                            ' AGUINALDO_DIF is stored into an Integer, so any fractional day value
                            ' is rounded before being priced. A DBNull gives 0.
                            DiasVacaciones = IIf(Not IsDBNull(mRow("AGUINALDO_DIF")), mRow("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = DiasVacaciones
                        .Item("30").Total = DiasVacaciones * Trabajador.SueldoDiario
                    End If
                End If
                ' The annual exemption is 30 daily bases, from UMA or from the minimum wage
                ' depending on Exento_UMA.
                Dim SalarioTope As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Subtracting the exemption already accumulated this year stops the year's total
                ' from exceeding the cap. A negative result is floored at 0.
                SalarioTope -= mANUALES.Item("EX30").AcumuladoAnual
                SalarioTope = IIf(SalarioTope < 0.0, 0, SalarioTope)
                ' With a base of 100 the cap is 3000; after 1000 already exempted, 2000 remains. A
                ' bonus of 1479.45 is fully exempt. One of 2500 has 2000 exempt and 500 taxable.
                ' When nothing remains, all of it is taxable.
                If .Item("30").Total > SalarioTope And SalarioTope > 0.0 Then
                    .Item("EX30").Total = SalarioTope
                    .Item("30").Exento = SalarioTope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= SalarioTope And SalarioTope > 0.0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf SalarioTope = 0.0 Then
                    .Item("EX30").Total = 0.0
                    .Item("30").Exento = 0.0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity (32). A capture is honoured unless the key is F05. Otherwise the first non-zero
    ''' figure among the settlement's amount, months, days and seniority days sets both the day
    ''' count and the total.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' Under F05 a captured 32 is ignored and the F05 derivation below runs instead.
            If Concepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then 'Verifica si el concepto fue capturado
                ' Captured priority: Cap1 days at the daily wage, then the Cap2 amount, then the
                ' Cap3 amount. All zero gives 0.
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0.0
                End If
            Else
                ' Order of precedence: AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias,
                ' AntiguedadDias. If all are zero, Cap1 and Total keep their previous values.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        ' The amount is given, so Cap1 is back-derived as amount over the daily
                        ' wage. For example, 12000 / 400 = 30 days.
                        Concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        Concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                        ' Months count as 30 days each. For example, 3 months is 90 days, and at
                        ' 400 that is 36000.
                        Concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Concepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        Concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        Concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Under F05 the daily rate comes from Cap3 of 32 instead of from the worker's
                    ' wage.
                    If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.AntiguedadMonto / Concepto.Cap3
                        Concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Concepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * Concepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        Concepto.Total = mFINIQUITO.IndeminizacionDias * Concepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                        Concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        Concepto.Total = mFINIQUITO.AntiguedadDias * Concepto.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity of 32A. Years are either captured or derived from seniority days. When Anios is
    ''' positive and either the key is F03 or Antiguedad is 15 or more, Cap1 and Total are
    ''' recomputed. That recomputation also replaces captured values.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SalarioTope As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Anios As Double
                ' Captured: Cap1 is read as years and Cap2 as the amount.
                If mCONCEPTOS.Item("32A").Capturado Then
                    Anios = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    ' Years are seniority days over 365, rounded up to the next whole year when
                    ' the fraction is 0.49 or more. Below that the exact fraction is kept. For
                    ' example, 1000 days gives 2.7397 and becomes 3, while 900 days stays 2.4658.
                    Anios = mFINIQUITO.AntiguedadDias
                    Anios = Anios / 365
                    If Anios - Decimal.Truncate(Anios) >= 0.49 Then
                        Anios = Decimal.Truncate(Anios) + 1
                    Else
                        Anios = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                ' Cap1 becomes Anios × Antiguedad × 365, and Total is that times the daily wage.
                ' When both conditions hold, the second block writes the same values again.
                If Anios > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                ' The result is fully taxable.
                mCONCEPTOS.Item("32A").Exento = 0.0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as the amount. Otherwise Total is left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (33). The daily rate is the wage limited to twice the chosen base. Without
    ''' a capture, an amount is computed only for key F03 or when Antiguedad is 15 or more.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SalarioTope As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Anios As Double
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' For example, with a base of 100 the limit is 200. A daily wage of 400 is
                    ' limited to 200, while 150 is used as is.
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioTope * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0
                End If
            Else
                ' Under F03 the years are settlement seniority rounded to the nearest whole year
                ' at the 0.49 boundary.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Anios = mFINIQUITO.Antiguedad
                    ' A fraction of 0.49 or more rounds up; anything less truncates. So 4.6
                    ' becomes 5 and 4.3 becomes 4.
                    If Anios - Decimal.Truncate(Anios) >= 0.49 Then
                        Anios = Decimal.Truncate(Anios) + 1
                    Else
                        Anios = Decimal.Truncate(Anios)
                    End If
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Rate × PrimaAntiguedad days per year × years. For example, 200 × 12 × 5
                        ' = 12000. Cap1 keeps the days per year, not the total days.
                        mCONCEPTOS.Item("33").Total = (SalarioTope * 2) * mFINIQUITO.PrimaAntiguedad * Anios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios
                    End If

                End If
                ' Same computation for 15 or more years of seniority. When the key is also F03,
                ' this block writes the same result again. If neither condition holds, 33 keeps
                ' its previous values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Anios = mFINIQUITO.Antiguedad
                    If Anios - Decimal.Truncate(Anios) >= 0.49 Then
                        Anios = Decimal.Truncate(Anios) + 1
                    Else
                        Anios = Decimal.Truncate(Anios)
                    End If
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (SalarioTope * 2) * mFINIQUITO.PrimaAntiguedad * Anios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus 40B, fully taxable. A captured Cap1 replaces Total, and whatever Total
    ''' then holds is added to PGR1. This runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which can
    ''' overwrite 40B's Total afterwards.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' This is added even when 40B is not captured, so a Total left by an earlier step
                ' is also taxed here.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Attendance bonus 41A. The Cap2 amount takes precedence over Cap1. A captured value is
    ''' mirrored into 53E, and the Total is always added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' Only the captured path copies into 53E. Without a capture, 53E is not
                    ' touched.
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41C is Cap1 days at the daily wage. When captured, the same amount also
    ''' replaces 40B's Total with no exemption, and 41C's Total is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * Trabajador.SueldoDiario
                    ' This overwrite of 40B happens after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has
                    ' already posted 40B to PGR1.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund (44). A capture is fully exempt. Otherwise the balance of
    ''' 54 plus this run's 42 is fully exempt. EX44 is assigned here but added to in
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so when both run this one has to come first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mConcepto As CLS_CONCEPTO = .Item("44")
                If mConcepto.Capturado Then
                    ' First non-zero of Cap1, Cap2 and Cap3 is the amount, or 0 if all are zero.
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0.0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    .Item("EX44").Total = mConcepto.Exento
                Else
                    ' When the balances collection has no 54 entry, Total and Exento keep their
                    ' previous values before 42 is added.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        mConcepto.Total = mSALDOS.Item("54").Saldo
                        mConcepto.Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' This run's contribution (42) is added on top of the accumulated balance and
                    ' is also exempt.
                    mConcepto.Total += .Item("42").Total
                    mConcepto.Exento += .Item("42").Total
                    .Item("EX44").Total = mConcepto.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the company's savings fund (44A) the same way, from balance 54A plus 42. It adds
    ''' onto EX44 with += instead of assigning, so EX44 ends up holding the exemptions of both 44
    ''' and 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mConcepto As CLS_CONCEPTO = .Item("44A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0.0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    .Item("EX44").Total += mConcepto.Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        mConcepto.Total = mSALDOS.Item("54A").Saldo
                        mConcepto.Exento = mSALDOS.Item("54A").Saldo
                    End If
                    mConcepto.Total += .Item("42").Total
                    mConcepto.Exento += .Item("42").Total
                    .Item("EX44").Total += mConcepto.Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)

        End Try
    End Function



    ''' <summary>
    ''' Food vouchers (45). A day count is picked from DVIG or DNOM, and SEPD and DPEND are added.
    ''' The exempt limit is one daily base per day. The amount and exemption are posted through 49
    ''' and EX49, while 45 carries only the Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****************************************************************************************************
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES
            '****************************************************************************************************
            Dim FactorSueldoMinimo As Double
            Dim TopeExento As Double
            Dim DiasVale As Integer
            Dim ValeMonto As Double
            Dim ValeExento As Double
            Dim DiasAguinaldo As Integer
            Dim Meses As Integer
            Dim FechaInicial, FechaFinal As DateTime
            Dim Strfind As String
            Dim rowsNa() As DataRow
            Dim Au, Inc As Double
            Dim mTable As DataTable
            Dim mTableva As DataTable
            Dim RowVa() As DataRow
            Dim DiasVaPa As Double
            '****************************************************************************************************
            DiasVaPa = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, _
                Periodo.Ejercicio, Periodo.MesAcumula)
            DiasVaPa = DiasVaPa + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, _
            Periodo.Ejercicio, Periodo.MesAcumula)

            Dim DiasVale_ As Integer

            ' DNOM is preferred whenever it is non-zero, and DVIG is used only when DNOM is 0.
            ' With both at 0, DiasVale_ keeps its default of 0.
            If Conceptos.Item("DVIG").Total <> 0 And Conceptos.Item("DNOM").Total = 0 Then
                DiasVale_ = Conceptos.Item("DVIG").Total
            ElseIf Conceptos.Item("DVIG").Total = 0 And Conceptos.Item("DNOM").Total <> 0 Then
                DiasVale_ = Conceptos.Item("DNOM").Total
            ElseIf Conceptos.Item("DVIG").Total <> 0 And Conceptos.Item("DNOM").Total <> 0 Then
                DiasVale_ = Conceptos.Item("DNOM").Total
            End If

            ' SEPD and DPEND are added to the chosen days. DiasVale is an Integer, so a fractional
            ' sum is rounded.
            DiasVale = DiasVale_ + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total
            FactorSueldoMinimo = IIf(Conceptos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Thirty daily bases divided by 30 and multiplied by the days works out to one base
            ' per day. For example, a base of 100 over 15 days gives 1500.
            TopeExento = FactorSueldoMinimo * 30
            TopeExento = (TopeExento / 30) * DiasVale
            ValeMonto = 0
            Conceptos.Item("45").Total = ValeMonto

            ' A captured Cap1 is taken as the amount and is fully exempt, with no check against
            ' TopeExento.
            If Conceptos.Item("45").Capturado Then
                ValeMonto = Conceptos.Item("45").Cap1
                Conceptos.Item("45").Total = ValeMonto
                Conceptos.Item("49").Total = Conceptos.Item("45").Total
                Conceptos.Item("EX49").Total = ValeMonto
                Conceptos.Item("49").Exento = ValeMonto
                Conceptos.Item("49").Gravado = Conceptos.Item("49").Total - Conceptos.Item("49").Exento
            Else
                Dim SalarioMinimo As Double
                ' Worker types whose first letter is S use the ValesDespensaSp rate, and all
                ' others use ValesDespensaCp.
                If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    SalarioMinimo = gPARAMS02.ValesDespensaSp
                Else
                    SalarioMinimo = gPARAMS02.ValesDespensaCp
                End If
                ' Daily wage × days × rate. For example, 400 × 15 × 0.1 = 600.
                ValeMonto = Trabajador.SueldoDiario * DiasVale * SalarioMinimo
                Conceptos.Item("45").Total = ValeMonto
                ' Exempt up to the limit. 600 against 1500 is fully exempt. An amount of 2000
                ' would have 1500 exempt and 500 taxable in 49.
                ValeExento = IIf(Conceptos.Item("45").Total <= TopeExento, Conceptos.Item("45").Total, TopeExento)
                Conceptos.Item("49").Total = Conceptos.Item("45").Total
                Conceptos.Item("EX49").Total = ValeExento
                Conceptos.Item("49").Exento = ValeExento
                Conceptos.Item("49").Gravado = Conceptos.Item("49").Total - Conceptos.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement (45A). It is paid only when captured: either a direct Cap2 amount, or a
    ''' monthly Cap1 prorated by the days of the current run and capped at 30 rounded daily bases.
    ''' The result is always added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Periodo As CLS_PERIODO = mPERIODO
                ' Starting at 0 means a non-captured complement contributes nothing to PGR1.
                .Item("45A").Total = 0.0

                Trabajador.LoadKardexBasico()

                Dim Mes As Double = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
                Dim DiasV, DiasVA, DiasT As Double
                ' Days of this run: worked plus vacation, seventh day and pending days, minus
                ' absences, plus DIASO. DVAC here is the value set by p_20A_VacacionesProporcion.
                DiasV = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasV = DiasV - .Item("DAUS").Total + .Item("DIASO").Total
                DiasVA = mConceptosA.Item("DVIG").AcumuladoMensual + mConceptosA.Item("DVAC").AcumuladoMensual + mConceptosA.Item("SEPD").AcumuladoMensual + mConceptosA.Item("DPEND").AcumuladoMensual
                DiasVA = DiasVA - mConceptosA.Item("DAUS").AcumuladoMensual + mConceptosA.Item("DIASO").AcumuladoMensual
                DiasT = DiasV + DiasVA
                Dim gFactorSueldoMinimo As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Thirty daily bases rounded to a whole amount. Math.Round with no digits rounds
                ' halves to the nearest even number.
                Dim TopeSalMinimo30 As Double = gFactorSueldoMinimo * 30
                TopeSalMinimo30 = Math.Round(TopeSalMinimo30, 0)
                '************************************************************************************************************
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Monthly amount over 30, times the days. For example, 3000 / 30 × 15 =
                        ' 1500, which stays under a limit of 3000. Anything above the limit is cut
                        ' to it.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * (DiasV)
                        If .Item("45A").Total > TopeSalMinimo30 Then
                            .Item("45A").Total = TopeSalMinimo30
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0.0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box settlement (49Y). The first non-zero captured value is used; otherwise the
    ''' balance of 64 is taken.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConceptoTOTA As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            With mCONCEPTOS
                If mConceptoTOTA.Capturado = True Then
                    If mConceptoTOTA.Cap1 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap1
                    ElseIf mConceptoTOTA.Cap2 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap2
                    ElseIf mConceptoTOTA.Cap3 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap3
                    Else
                        mConceptoTOTA.Total = 0.0
                    End If
                Else
                    ' When the collection has no 64 entry, Total is left as it was.
                    If Not mSALDOS.Item("64") Is Nothing Then
                        mConceptoTOTA.Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest (49Z). It is set only from a capture: first non-zero Cap, or 0 when all
    ''' are zero. Otherwise Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConceptoTOTA As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            With mCONCEPTOS
                If mConceptoTOTA.Capturado = True Then
                    If mConceptoTOTA.Cap1 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap1
                    ElseIf mConceptoTOTA.Cap2 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap2
                    ElseIf mConceptoTOTA.Cap3 <> 0 Then
                        mConceptoTOTA.Total = mConceptoTOTA.Cap3
                    Else
                        mConceptoTOTA.Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settlement ISR goes through CalculaISRFiniquitoIncisoC. AplicaPagoSubs comes from the
    ''' settlement record. Marked Overridable so a derived class can swap the tax rule.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher deduction 53 mirrors the voucher perception 45, so it depends on
    ''' p_45_ValesDespensa_FIN having run. A negative 45 becomes 0, and a capture uses Cap1.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund refund (54B). It is taken from a capture, or computed as both fund balances
    ''' plus twice this run's 42, minus what 54B already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim AcumuladoAnualFaTrabajador As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim mConceptoFactor As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If mConceptoFactor.Capturado Then
                    If mConceptoFactor.Cap1 <> 0 Then
                        mConceptoFactor.Total = mConceptoFactor.Cap1
                    ElseIf mConceptoFactor.Cap2 <> 0 Then
                        mConceptoFactor.Total = mConceptoFactor.Cap2
                    ElseIf mConceptoFactor.Cap3 <> 0 Then
                        mConceptoFactor.Total = mConceptoFactor.Cap3
                    Else
                        mConceptoFactor.Total = 0.0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' For example, 5000 + 5000 + 2 × 200 − 1000 = 9400. A missing 54A counts
                        ' as 0, but a missing 54 leaves Total as it was.
                        mConceptoFactor.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (.Item("42").Total * 2) - AcumuladoAnualFaTrabajador
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues (58). The dues are always recomputed from 0. A capture uses Cap1. Otherwise they
    ''' are charged only when DVIG is non-zero, using a fixed amount, a 3% rate or a monthly top-up,
    ''' depending on company, branch and category.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SalarioMinimo As Double = IIf(Conceptos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Conceptos.Item("58").Total = 0.0
            If Conceptos.Item("58").Capturado Then
                Conceptos.Item("58").Total = Conceptos.Item("58").Cap1
            Else
                ' A worker with no worked days this run is charged no dues.
                If Conceptos.Item("DVIG").Total <> 0 Then
                    ' The fixed amount applies to category S outside the listed companies when the
                    ' parameter is non-zero, or to company 005 at any branch other than 005. VB's
                    ' And and Or evaluate every operand.
                    If ((Trabajador.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And (Trabajador.ClaveCompania.Trim <> "001" And _
                        Trabajador.ClaveCompania.Trim <> "002" And _
                        Trabajador.ClaveCompania.Trim <> "003" And _
                        Trabajador.ClaveCompania.Trim <> "004" And _
                        Trabajador.ClaveCompania.Trim <> "006" And _
                        Trabajador.ClaveCompania.Trim <> "012" And _
                        Trabajador.ClaveCompania.Trim <> "009")) Or _
                        (Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim <> "005") Then
                        Conceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If Trabajador.CategoriaFactor.Trim = "S" Then
                            If Trabajador.ClaveCompania.Trim = "003" Then
                                ' Company 003: 3% of the daily wage per payroll day. For example,
                                ' 400 × 0.03 × 15 = 180.
                                Conceptos.Item("58").Total = Trabajador.SueldoDiario * 0.03 * Conceptos.Item("DNOM").Total
                            End If
                            If Trabajador.ClaveCompania.Trim = "009" And Conceptos.Item("DNOM").Total > 0 Then
                                ' Company 009: twice the parameter minus what was already deducted
                                ' this month. For example, with a parameter of 50 and 50 already
                                ' taken, the charge is 50.
                                Conceptos.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2 - mConceptosA.Item("58").AcumuladoMensual)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 and 012, category S, with at least one payroll
    ''' day. A capture uses Cap1; otherwise the month is topped up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos.Item("DNOM").Total >= 1 Then 'Si no trabajo en la quincena no se le descuenta.
                    If Conceptos.Item("58A").Capturado Then
                        Conceptos.Item("58A").Total = Conceptos.Item("58A").Cap1
                    Else
                        ' For example, 40 already deducted this month gives 29. At 69 or more,
                        ' Total is not changed.
                        If mConceptosA.Item("58A").AcumuladoMensual < 69 Then
                            Conceptos.Item("58A").Total = (69 - mConceptosA.Item("58A").AcumuladoMensual)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58B uses the same gating as 58A but tops the month up to 5. For example, 2 already
    ''' deducted gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Trabajador.ClaveCompania.Trim = "009" Or Trabajador.ClaveCompania.Trim = "012" Then
                If Trabajador.CategoriaFactor.Trim = "S" And Conceptos.Item("DNOM").Total >= 1 Then
                    If Conceptos.Item("58B").Capturado Then
                        Conceptos.Item("58B").Total = Conceptos.Item("58B").Cap1
                    Else
                        If mConceptosA.Item("58B").AcumuladoMensual < 5 Then
                            Conceptos.Item("58B").Total = 5 - mConceptosA.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 66 is charged only when deduction 56 has a non-zero Total. 56 itself runs only when
    ''' DVIG is positive. Without a capture, the policy amount is topped up against what accumulated
    ''' this bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConceptosA As CLS_COLLECTION_CONCEPTOS = mANUALES
            If Conceptos.Item("56").Total <> 0 Then
                If Conceptos.Item("66").Capturado Then
                    ' First non-zero captured value is used. With all three at 0 the fall-back is
                    ' Cap1, which is also 0.
                    If Conceptos.Item("66").Cap1 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap1
                    ElseIf Conceptos.Item("66").Cap2 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap2
                    ElseIf Conceptos.Item("66").Cap3 <> 0 Then
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap3
                    Else
                        Conceptos.Item("66").Total = Conceptos.Item("66").Cap1
                    End If
                Else
                    Dim PolizaMensual As Double
                    PolizaMensual = mConceptosA.Item("66").AcumuladoBimestral
                    ' For example, a policy of 15 with 10 already accumulated gives 5. At or above
                    ' the policy amount it gives 0.
                    If PolizaMensual < gPARAMS02.PolizaSeguroInfonavit Then
                        Conceptos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - PolizaMensual
                    Else
                        Conceptos.Item("66").Total = 0.0
                    End If
                End If
            Else
                Conceptos.Item("66").Total = 0.0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 takes Cap1 only when captured. Otherwise Total stays as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '******************************* Variables de conceptos, periodos y trabajadores ********************
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            '****************************************************************************************************

            If Conceptos.Item("99").Capturado Then
                Conceptos.Item("99").Total = Conceptos.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Incapacidades As Integer = 0
            Dim RetardosFlt As Integer = 0
            Dim FechaInicial, FechaFinal As DateTime
            Dim rows() As DataRow
            Dim Strfind As String

            ' A capture overrides the count, and the function exits before any absence lookup.
            If Conceptos.Item("DINCAP").Capturado Then
                Conceptos.Item("DINCAP").Total = Conceptos.Item("DINCAP").Cap1
                Exit Function
            End If
            ' TipoCorteIncapacidades "A" counts within the payroll cut-off dates; any other value
            ' uses the period dates.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                FechaInicial = Periodo.FechaCorteInicial
                FechaFinal = Periodo.FechaCorteFinal
            Else
                FechaInicial = Periodo.FechaInicial
                FechaFinal = Periodo.FechaFinal
            End If
            ' A last movement inside the window moves the start to that date, so days before it
            ' are not counted.
            If Trabajador.FechaUltimoMov >= FechaInicial And Trabajador.FechaUltimoMov <= FechaFinal Then
                FechaInicial = Trabajador.FechaUltimoMov
            End If
            'Calcula los dias de incapacidad general
            Dim mTable As DataTable = Trabajador.GetAusentismos()
            If Not mTable Is Nothing Then
                Strfind = "(fecha_ausentismo>=#" + _
                Format(FechaInicial, "MM/dd/yyyy") + "#)" + _
                " AND (fecha_ausentismo<=#" + _
                Format(FechaFinal, "MM/dd/yyyy") + "#)" + _
                " AND (tipo_ausentismo IN ('I'))"
                rows = mTable.Select(Strfind)
                Incapacidades = rows.Length
            End If
            Conceptos.Item("DINCAP").Total = Incapacidades
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused-absence days (DIASF). It counts the worker's rows in gdtFALTAS when PagoVigencia
    ''' is "NO". With any other value and no capture, Total is left unchanged. Marked Overridable.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim DiasF As Integer = 0
            If Conceptos.Item("DIASF").Capturado Then
                Conceptos.Item("DIASF").Total = Conceptos.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Strfind As String
                    Dim rows() As DataRow
                    Dim FechaInicial, FechaFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        FechaFinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        FechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= FechaInicial And Trabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If
                    ' The worker key is matched on column cve146, with single quotes doubled so
                    ' the key cannot break the filter string.
                    Strfind = "(cve146='" + Replace(Trabajador.Clave.Trim, "'", "''") + "')"
                    rows = gdtFALTAS.Select(Strfind)
                    DiasF = rows.Length
                    ' For payroll type "1" the count is capped at 6. For example, 8 rows become 6.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And DiasF > 6 Then DiasF = 6
                    Conceptos.Item("DIASF").Cap1 = DiasF
                    Conceptos.Item("DIASF").Total = DiasF

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days (DVIG), net of vacation days. A capture or any non-zero Cap1 wins. Otherwise it
    ''' uses DiasTrabajados minus DVAC, limited to 15 in month-end periods for PagoConfianza workers
    ''' of any type but SA. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared before the Try so the catch message can include the worker key.
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasVigentes As Integer = 0
        Try
            Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos.Item("DVIG").Cap1 <> 0 Or Conceptos.Item("DVIG").Capturado Then
                Conceptos.Item("DVIG").Total = Conceptos.Item("DVIG").Cap1
            Else
                ' The 15-day limit applies only with PagoConfianza on, a worker type other than
                ' SA, and a period flagged IsMesFin.
                If gPARAMS02.PagoConfianza Then
                    If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin Then
                        ' For example, period days 16, DiasTrabajados 16 and DVAC 3 give 15 − 3 =
                        ' 12. With DiasTrabajados 10, the result is 10 − 3 = 7.
                        If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                            Conceptos.Item("DVIG").Total = 15 - Conceptos.Item("DVAC").Total
                        Else
                            Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total
                        End If
                    Else
                        Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total
                    End If
                Else
                    Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total
                End If
            End If
            ' Vacation days larger than worked days would go negative, so the result is floored at
            ' 0.
            If Conceptos.Item("DVIG").Total < 0 Then
                Conceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + Trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Absence days (DAUS) in the payroll cut-off range are counted and then subtracted from DVIG.
    ''' DVIG must already be set when this runs, and each call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ini, Fin As DateTime
            Dim mTable As DataTable
            Dim rows() As DataRow
            Dim Strfind As String
            Dim DiasA As Integer
            Dim Mes As Integer = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
            Dim Ano As Integer = Periodo.FechaCorteFinal.Year.ToString
            If Mes <= 0 Then
                Mes = 12
                Ano -= 1
            End If
            Ini = CDate("23/" & Mes & "/" & Ano)
            Fin = CDate("22/" + Periodo.FechaCorteFinal.Month.ToString + "/" + Periodo.FechaCorteFinal.Year.ToString)

            mTable = Trabajador.GetAusentismos()
            If Not mTable Is Nothing Then
                ' Absence types F, I, O, P, R, S and PE within the inclusive cut-off dates count
                ' one day per row. If GetAusentismos returns Nothing, DiasA keeps its default of
                ' 0.
                Strfind = "(fecha_ausentismo>=#" + _
                Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") + "#)" + _
                " AND (fecha_ausentismo<=#" + _
                Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") + "#)" + _
                " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rows = mTable.Select(Strfind)
                DiasA = rows.Length
            End If
            Conceptos.Item("DAUS").Total = 0.0
            Conceptos.Item("DAUS").Total = DiasA

            ' DVIG is reduced in place and floored at 0. For example, 15 worked days with 3
            ' absences leaves 12.
            Conceptos.Item("DVIG").Total -= Conceptos.Item("DAUS").Total
            If Conceptos.Item("DVIG").Total < 0 Then
                Conceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay (TOTA) to whole units. The difference goes to REDO and is added to DEDU,
    ''' so PERC minus DEDU still equals TOTA. PERC and DEDU must already hold their final totals.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no digits sends halves to the even whole number. A net of
                ' 8000.40 gives 8000 and REDO 0.40; 8000.60 gives 8001 and REDO −0.40; 8000.50
                ' gives 8000.
                Dim Neto As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double = .Item("TOTA").Total - Neto
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = Neto
                ' With PERC 10000.40 and DEDU 2000.00, DEDU becomes 2000.40, and 10000.40 −
                ' 2000.40 equals the rounded 8000.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the exempt split of the indemnity concepts to EXENTOS_INDEMNIZACION_G_. It must
    ''' run after 32, 32A, 32B and 33 have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in dependency order: day counts, perceptions, perception totals,
    ''' deductions and tax, provisions, then final totals. LiqPrestamos is passed only to the
    ''' deduction and balance step, and mFINIQUITO feeds the settlement-specific steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        '****************************************************************************************************
        Try
            '****************************************************************************************************
            ''CONCEPTOS DE TIEMPO
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day concepts go first because the perception steps price their amounts from these
            ' counts.
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'Dia de descanso x laborado SemanL
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ''CONCEPTOS DE PERCEPCION
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime must run before the other perceptions because it posts into PGR1 and EX10.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation proportion must come before the vacation balance and the vacation premium.
            ' It sets DVAC and may mark 21 as captured with the vacation days.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The vacation premium reads 21 as prepared by p_20A_VacacionesProporcion.
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The bonus exemption reads the annual EX30 from mANUALES, so the annual accumulations
            ' must already be loaded.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The indemnity exemptions run only after all four indemnity concepts have their
            ' Totals.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is posted to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ can overwrite its
            ' Total.
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers must precede the voucher complement and the voucher deduction
            ' d_53_VALES_DESPENSA_FIN, which mirrors 45.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions, exempt and taxable totals are computed here, ahead of the deductions,
            ' so the tax step sees them. Perceptions are summed again at the end.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'adelantamos acumulado de percepciones
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''CONCEPTOS DE DEDUCCION
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step needs PGR1 and the exempt totals produced just above.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deduction 56 runs only when there are worked days. Concept 66 later depends on its
            ' Total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The union deductions read DVIG and DNOM, so the day counts set at the top must be
            ' final by now.
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '''''APLICA PARA LINEA 2 DE DEDUCCIONES
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''CERT
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Runs under the same worked-days condition as 56, and charges only when 56 came
                ' out non-zero.
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''CONCEPTOS DE PROVISION
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The provision steps run after all perceptions and deductions and before the final
            ' totals.
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''CONCEPTOS DE TOTALES
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deductions are summed after the last deduction step, then the net and rounding are
            ' produced.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' An exception that reaches this handler skips every remaining step of the sequence,
            ' unlike failures caught inside the individual methods.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try


        '****************************************************************************************************
    End Sub

End Class
