' Computes a leaving worker's final pay. Each p_ method fills a perception concept, each d_ method
' a deduction and each c_ method a day count or total, all by reading and writing entries of one
' CLS_COLLECTION_CONCEPTOS keyed by string codes such as "10", "EX10" or "PGR1".
' ProcesarCalculoFiniquito drives the run in a fixed order: day counts, perceptions, gross and
' taxable totals, deductions and tax, then provisions and final totals, so later methods read
' Totals that earlier ones wrote. Most methods check the concept's Capturado flag and captured
' values (Cap1 to Cap3) first, and only otherwise derive the amount from the worker, the period,
' the settlement record, balances and the global parameters in gPARAMS02. Every method traps its
' own exceptions in a message box, so a failure in one is reported and the driver moves on to the
' next call.
Imports System.Data.OleDb
Imports System.Windows.Forms.Application
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS
''' <summary>
''' Three methods, d_51_ISPT_ProyectaSUBSMen_FIN, c_DINCAP_DiasIncapacidadEGFIN and
''' c_DIASF_DiasFaltaInjustificada_FIN, are Overridable, so a derived class can replace those steps
''' while ProcesarCalculoFiniquito keeps its call order.
''' </summary>
Public Class CLS_CRYSTAL_VTA_030_fin
    Inherits CLS_CRYSTAL_VTA_030
    Dim OPERACION As String
    ''' <summary>
    ''' Splits the captured concepts 10, 11, 17 and 18 into exempt and taxable parts. Concept 11 is
    ''' always fully taxable. For 10, 17 and 18 the exemption ceiling is consumed in turn: 17's test
    ''' subtracts EX10, and 18's subtracts EX10 and EX17. Every taxable part is added to PGR1. The
    ''' multiplier Dobles is taken only from concept 10's Cap1 but applies to all three ceilings.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only 10, 11 and EX10 are zeroed, so a non-captured 10 or 11 ends at 0. EX10 at 0
            ' makes the later tests for 17 and 18 subtract nothing when 10 is not captured.
            CONCEPTOS("10").Total = 0
            CONCEPTOS("11").Total = 0
            CONCEPTOS("EX10").Total = 0
            ' Dobles is 1 when concept 10's Cap1 is below 9 and 2 from 9 upward. With base 100,
            ' Cap1 8 gives a ceiling of 500 and Cap1 9 gives 1000.
            Dim Dobles = CInt(IIf(CONCEPTOS("10").Cap1 < 9, 1, 2))
            Dim Salario, TopeExencion As Double
            If CONCEPTOS("10").Capturado Then
                ' Cap1 alone counts units of twice SueldoDiario/8: wage 400 and Cap1 6 give
                ' 400/8×2×6 = 600. Cap2 alone is taken as the amount. If both are set or neither
                ' is, Total stays at the 0 set above.
                If CONCEPTOS("10").Cap1 <> 0 And CONCEPTOS("10").Cap2 = 0 Then CONCEPTOS("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * CONCEPTOS("10").Cap1
                If CONCEPTOS("10").Cap1 = 0 And CONCEPTOS("10").Cap2 <> 0 Then
                    CONCEPTOS("10").Total = CONCEPTOS("10").Cap2
                End If
                ' Exento_UMA chooses the daily base for the ceiling: gPARAMS02.UMA_Diario when
                ' true, SalarioMinimoDf otherwise.
                Salario = CDbl(IIf(CONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Ceiling = base × 5 × Dobles, so base 100 with Dobles 1 gives 500.
                TopeExencion = Salario * 5 * Dobles
                ' A SueldoDiario at or below SalarioMinimoDf makes the whole amount exempt, with
                ' no ceiling and nothing added to PGR1. This test always uses the minimum wage,
                ' even when the ceiling uses UMA_Diario.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
                    CONCEPTOS("10").Exento = CONCEPTOS("10").Total
                    CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                Else
                    'Si Gravado es mas que el 50% excento
                    If (CONCEPTOS("10").Total / 2) <= TopeExencion Then
                        ' Half of Total is exempt while that half fits under the ceiling. Total
                        ' 600 with ceiling 500 gives 300 exempt, and the other 300 is taxable and
                        ' added to PGR1.
                        CONCEPTOS("EX10").Total = CONCEPTOS("10").Total / 2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("10").Total / 2)
                        CONCEPTOS("10").Exento = CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    Else
                        ' When half exceeds the ceiling, the exemption stops at the ceiling. Total
                        ' 1200 with ceiling 500 gives EX10 500, and 700 is added to PGR1 as
                        ' taxable.
                        CONCEPTOS("EX10").Total = TopeExencion
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("10").Total - TopeExencion)
                        CONCEPTOS("10").Exento = TopeExencion
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    End If
                End If
            End If
            If CONCEPTOS("11").Capturado Then
                ' Concept 11 pays three times SueldoDiario/8 per unit of Cap1, so wage 400 and
                ' Cap1 2 give 300. The whole amount goes to PGR1 with no exemption.
                CONCEPTOS("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS("11").Cap1
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("11").Total
                CONCEPTOS("11").Exento = 0
                CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
            End If
            If CONCEPTOS("17").Capturado Then
                ' For 17 and 18, Cap1 alone counts units of double SueldoDiario (wage 400 and Cap1
                ' 1 give 800), and Cap2 alone is the amount. Their Total is not zeroed at the
                ' start, so with both captures set or neither it keeps its incoming value.
                If CONCEPTOS("17").Cap1 <> 0 And CONCEPTOS("17").Cap2 = 0 Then CONCEPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
                If CONCEPTOS("17").Cap1 = 0 And CONCEPTOS("17").Cap2 <> 0 Then
                    CONCEPTOS("17").Total = CONCEPTOS("17").Cap2
                End If
                ' 17 and 18 choose their base from their own Exento_UMA but reuse Dobles from
                ' concept 10.
                Salario = CDbl(IIf(CONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                TopeExencion = Salario * 5 * Dobles
                ' As with 10, a wage at or below SalarioMinimoDf makes the whole of 17 exempt
                ' without touching PGR1.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                Else
                    'Si Gravado es mas que el 50% excento
                    If (CONCEPTOS("17").Total / 2) + CONCEPTOS("EX10").Total <= TopeExencion Then
                        ' The test adds EX10, so 10 and 17 share the ceiling. With ceiling 500,
                        ' EX10 300 and a 17 Total of 400, 200 + 300 = 500 still fits, so 200 is
                        ' exempt.
                        CONCEPTOS("EX17").Total = CONCEPTOS("17").Total / 2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("17").Total / 2)
                        CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    Else
                        ' Otherwise 17 is exempt only for what 10 left. With ceiling 500, EX10 300
                        ' and a 17 Total of 600, EX17 is 200 and 400 goes to PGR1.
                        CONCEPTOS("EX17").Total = TopeExencion - CONCEPTOS("EX10").Total
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("17").Total - CONCEPTOS("EX17").Total)
                        CONCEPTOS("17").Exento = TopeExencion - CONCEPTOS("EX10").Total
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    End If
                End If
            End If
            If CONCEPTOS("18").Capturado Then
                If CONCEPTOS("18").Cap1 <> 0 And CONCEPTOS("18").Cap2 = 0 Then CONCEPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
                If CONCEPTOS("18").Cap1 = 0 And CONCEPTOS("18").Cap2 <> 0 Then
                    CONCEPTOS("18").Total = CONCEPTOS("18").Cap2
                End If
                Salario = CDbl(IIf(CONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                TopeExencion = Salario * 5 * Dobles
                ' 18 applies the same minimum-wage test as 10 and 17.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                Else

                    ' 18 is tested against the ceiling minus what 10 and 17 together have already
                    ' exempted.
                    If (CONCEPTOS("18").Total / 2) + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total <= TopeExencion Then
                        CONCEPTOS("EX18").Total = CONCEPTOS("18").Total / 2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("18").Total / 2)
                        CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    Else
                        ' With ceiling 500, EX10 300, EX17 100 and an 18 Total of 300, half (150)
                        ' plus 400 exceeds 500. That gives EX18 100, and 200 is added to PGR1.
                        CONCEPTOS("EX18").Total = TopeExencion - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("18").Total - CONCEPTOS("EX18").Total)
                        CONCEPTOS("18").Exento = TopeExencion - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so concepts already written before the failure
            ' keep their values and the caller continues.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message())
        End Try
    End Function
    '
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Runs when either capture is nonzero or the concept is flagged. Cap2 takes priority
            ' and is paid without exclusion checks; only the Cap1 path applies the worker-type,
            ' department, position and Sunday-rest exclusions. Both paths pay Cap × SueldoDiario ×
            ' gPARAMS02.PrimaDominical and exempt up to one base salary per unit of Cap.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Salario As Double = CDbl(IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    ' Cap2 2, wage 500 and a PrimaDominical of 0.25 give 250. With base 100 the
                    ' exempt limit is 2 × 100 = 200, so EX19 is 200 and the taxable 50 is added to
                    ' PGR1.
                    If CONCEPTOS("19").Total > Salario * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").total = Salario * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("19").total - (Salario * CONCEPTOS("19").Cap2))
                        CONCEPTOS("19").Exento = Salario * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").gravado = CONCEPTOS("19").total - CONCEPTOS("19").Exento
                    Else
                        ' At or below the limit the whole amount is exempt and PGR1 is not
                        ' touched.
                        CONCEPTOS("EX19").total = CONCEPTOS("19").total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").total
                        CONCEPTOS("19").gravado = CONCEPTOS("19").total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' The key and the list are wrapped in commas, so only a whole entry matches.
                    If TRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Clearing Capturado and leaving the function marks the concept as not
                        ' paid. Total, EX19 and PGR1 keep whatever values they had.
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
                    ' A worker whose first or second rest day is the trimmed text DOMINGO is
                    ' excluded as well.
                    If (TRABAJADOR.Descanso1.Trim = "DOMINGO") Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    ' From here the calculation mirrors the Cap2 path, with Cap1 as the
                    ' multiplier.
                    CONCEPTOS("19").total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Salario As Double = CDbl(IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    If CONCEPTOS("19").Total > Salario * CONCEPTOS("19").Cap1 Then
                        CONCEPTOS("EX19").total = Salario * CONCEPTOS("19").Cap1
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("19").total - (Salario * CONCEPTOS("19").Cap1))
                        CONCEPTOS("19").Exento = Salario * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").gravado = CONCEPTOS("19").total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").total = CONCEPTOS("19").total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").total
                        CONCEPTOS("19").gravado = CONCEPTOS("19").total - CONCEPTOS("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 20A and passes its day count on: it writes DVAC and, when concept 21 has no
    ''' Cap3 and is not captured, copies 20A.Cap1 into 21.Cap1 and flags 21 as captured. That flag
    ''' makes p_21_PRIMA_VACACIONAL_FIN_, which the driver calls after p_20B_LiqSaldoVacaciones,
    ''' take its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTOS("20A").Capturado Then
                ' A captured Cap1 is a day count paid at SueldoDiario; otherwise Cap2 is the
                ' amount. The whole amount is taxable and added to PGR1.
                If CONCEPTOS("20A").Cap1 <> 0 Then CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario Else CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else
                'PAGO PROPORCION
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasTscurridos As Integer
                    Dim VacacionesProporcion As Double
                    Dim PagoPrima As Double
                    Dim DiasFaltas As Double
                    Dim FechaUltimoAniv As DateTime
                    ' Concept 21's capture is cleared so that the copy at the end of the method
                    ' can refill it with 20A's day count.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    DiasFaltas = 0
                    ' fnUltimoAniversario gives an anniversary of the hire date. If that
                    ' anniversary falls after the leaving date, the one a year earlier is used, so
                    ' the span starts on or before the leaving date.
                    FechaUltimoAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FechaUltimoAniv Then
                        FechaUltimoAniv = DateAdd(DateInterval.Year, -1, FechaUltimoAniv)
                    End If
                    ' The day count includes both ends: an anniversary 72 days before the leaving
                    ' date gives 73.
                    DiasTscurridos = DateDiff(DateInterval.Day, FechaUltimoAniv, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    Dim VacacionesPorDia As Double = TRABAJADOR.PrestacionVacaciones / 365
                    VacacionesProporcion = DiasFaltas
                    ' Days earned are PrestacionVacaciones/365 per elapsed day. 12 days a year
                    ' over 73 days gives 2.4 days, which at wage 400 pays 960.
                    VacacionesProporcion = VacacionesProporcion + (VacacionesPorDia * DiasTscurridos)
                    PagoPrima = VacacionesProporcion * TRABAJADOR.SueldoDiario
                    Dim PagoPrimaV As Double = (PagoPrima + CONCEPTOS("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count, and that is the value DVAC and concept
                    ' 21 receive below.
                    CONCEPTOS("20A").Cap1 = VacacionesProporcion
                    CONCEPTOS("20A").Total = PagoPrima
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + PagoPrima
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    'Proporcional de convenio
                    Dim iAnios As Integer
                    Dim VacacionesProporcion As Double
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    iAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' Integer division drops the fraction, so 700 days gives 1.92, which becomes
                    ' 1 year.
                    iAnios = iAnios \ 365
                    iAnios = Decimal.Truncate(iAnios)
                    ' A span under 365 days gives 0 years, which is raised to 1, so the table
                    ' lookup always uses a year count of at least 1.
                    iAnios = IIf(iAnios <= 0, 1, iAnios)
                    VacacionesProporcion = 0
                    ' FactoresDiferentes is queried with the company key, "SAE", "SA" and the year
                    ' count. The first row's VACACIONES_DIF is used as days, and it is 0 when the
                    ' value is null or no table comes back. An empty table makes Rows(0) throw,
                    ' and the Catch reports it.
                    Dim TablaDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAnios)
                    If TablaDif IsNot Nothing Then
                        Dim xRow As DataRow = TablaDif.Rows(0)
                        VacacionesProporcion = IIf(Not IsDBNull(xRow("VACACIONES_DIF")), xRow("VACACIONES_DIF"), 0)
                    End If
                    CONCEPTOS("20A").Cap1 = VacacionesProporcion
                    CONCEPTOS("20A").Total = VacacionesProporcion * TRABAJADOR.SueldoDiario
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
                End If
            End If
            ' DVAC receives 20A.Cap1 on every path. On the captured path Cap1 is 0 when Cap2
            ' carried the amount.
            mCONCEPTOS("DVAC").total = CONCEPTOS("20A").Cap1
            ' Both tests require 21 to be uncaptured, so the copy happens only when 21 has neither
            ' Cap3 nor Cap1.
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
    ''' <summary>
    ''' Pays the remaining vacation balance as days × SueldoDiario, fully taxable. A captured Cap1
    ''' is the balance. Otherwise, when the settlement's PagaVac is "SI", the first
    ''' gdtVACACIONESSALDOS row for the worker supplies SALDO, PRESTACION and DURACION. With no
    ''' capture, a PagaVac other than "SI" or no matching row, the concept ends at 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            Dim SaldoVacas As Integer = 0
            Dim PrestacionVacas As Integer = 0
            Dim DuracionVacas As Integer = 0
            If CONCEPTOS("20B").Capturado Then
                ' SaldoVacas is an Integer, so Visual Basic's implicit conversion rounds a
                ' captured 2.5 to 2 (halves go to even), and only whole days are paid.
                SaldoVacas = CONCEPTOS("20B").Cap1
            Else
                If FINIQUITO.PagaVac = "SI" Then
                    Dim xRows As DataRow()
                    ' Quotes in the worker key are doubled so that the key forms a valid
                    ' DataTable.Select string literal.
                    xRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(FINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If xRows.Length > 0 Then
                        SaldoVacas = xRows(0).Item("SALDO")
                        PrestacionVacas = xRows(0).Item("PRESTACION")
                        DuracionVacas = xRows(0).Item("DURACION")
                        CONCEPTOS("20B").Cap1 = SaldoVacas
                        CONCEPTOS("20B").Cap2 = PrestacionVacas
                        CONCEPTOS("20B").Cap3 = DuracionVacas
                    End If
                End If
            End If
            ' Cap1 to Cap3 are rewritten from the counters on every path, so on the captured path
            ' Cap2 and Cap3 become 0.
            CONCEPTOS("20B").Cap1 = SaldoVacas
            CONCEPTOS("20B").Cap2 = PrestacionVacas
            CONCEPTOS("20B").Cap3 = DuracionVacas
            CONCEPTOS("20B").Total = SaldoVacas * TRABAJADOR.SueldoDiario
            CONCEPTOS("20B").Exento = 0
            CONCEPTOS("20B").Gravado = CONCEPTOS("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends concept 21 to one of two calculations: the captured one when 21 is flagged or has a
    ''' Cap3, and the proportional one otherwise. p_20A_VacacionesProporcion usually sets that flag
    ''' first, so the order of the two calls in the driver decides which path runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If CONCEPTOS("21").Capturado Or CONCEPTOS("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 and its exempt share. Captured values are amounts: Cap1, else Cap2, else
    ''' 0. Otherwise, keys other than F09 pay in proportion to the days since the start of the
    ''' leaving year, net of absences, while F09 reads a per-seniority table. The exemption step at
    ''' the end applies to every path.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            If CONCEPTOS("30").Capturado Then
                If CONCEPTOS("30").Cap1 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf CONCEPTOS("30").Cap2 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If
            Else
                Dim FechaCalculo As Date
                'pago proporcional    
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The count starts on 1 January of the leaving year.
                    FechaCalculo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A hire date on or after 1 January moves the start forward, so only days
                    ' since hiring count.
                    If mFINIQUITO.FechaIngreso >= FechaCalculo Then FechaCalculo = mFINIQUITO.FechaIngreso
                    Dim DiasTCalculo As Integer
                    Dim PagoAguinaldo As Double
                    Dim DiasFaltas As Integer
                    Dim xRows As DataRow()
                    Dim tAus As DataTable = TRABAJADOR.GetAusentismos()
                    Dim Faltas As String = ""
                    DiasFaltas = 0
                    ' Each absence row of type F, P, X or S dated between the start and the
                    ' leaving date removes one day. With no absence table, nothing is removed.
                    If tAus IsNot Nothing Then
                        Faltas = "(fecha_ausentismo>=#" & Format(FechaCalculo, "MM/dd/yyyy") & "#) AND " &
                                 "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                 "(tipo_ausentismo IN ('F','P','X','S'))"
                        xRows = tAus.Select(Faltas)
                        DiasFaltas = xRows.Length
                    End If
                    ' Starting on day 1 and leaving on day 90 of the year gives 90 days, and 2
                    ' absences leave 88. With PrestacionAguinaldo 15 that earns 15/365×88 ≈ 3.62
                    ' days, which at wage 400 pays ≈ 1446.58.
                    DiasTCalculo = DateDiff(DateInterval.Day, FechaCalculo, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    DiasTCalculo = DiasTCalculo - DiasFaltas
                    Dim AguinaldoPorDia As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim AguinaldoProporcion As Integer = DiasTCalculo
                    PagoAguinaldo = AguinaldoPorDia * AguinaldoProporcion * TRABAJADOR.SueldoDiario
                    ' Cap1 stores the days earned, not the days elapsed.
                    CONCEPTOS("30").Cap1 = AguinaldoPorDia * AguinaldoProporcion
                    CONCEPTOS("30").Total = PagoAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    'Pago proporcional convenio()
                    Dim iAnios As Integer
                    Dim AguinaldoProporcion As Integer
                    iAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    iAnios = iAnios \ 365
                    iAnios = Decimal.Truncate(iAnios)
                    iAnios = IIf(iAnios <= 0, 1, iAnios)
                    AguinaldoProporcion = 0
                    ' The lookup matches the F09 vacation path but reads AGUINALDO_DIF. Because
                    ' AguinaldoProporcion is an Integer, a fractional value is rounded to whole
                    ' days before being paid at SueldoDiario.
                    Dim TablaDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iAnios)
                    If TablaDif IsNot Nothing Then
                        Dim xRow As DataRow = TablaDif.Rows(0)
                        AguinaldoProporcion = IIf(Not IsDBNull(xRow("AGUINALDO_DIF")), xRow("AGUINALDO_DIF"), 0)
                    End If
                    CONCEPTOS("30").Cap1 = AguinaldoProporcion
                    CONCEPTOS("30").Total = (AguinaldoProporcion * TRABAJADOR.SueldoDiario)
                End If
            End If
            'EXENTOS
            Dim Salario As Double = CDbl(IIf(CONCEPTOS("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30)))
            Salario = Salario - mANUALES("EX30").AcumuladoAnual
            Salario = IIf(Salario < 0, 0, Salario)
            If CONCEPTOS("30").Total > Salario And Salario > 0 Then
                CONCEPTOS("EX30").total = Salario
                CONCEPTOS("30").Exento = Salario
                CONCEPTOS("30").gravado = CONCEPTOS("30").total - CONCEPTOS("30").Exento
            ElseIf CONCEPTOS("30").total < Salario And Salario > 0 Then
                CONCEPTOS("EX30").total = CONCEPTOS("30").total
                CONCEPTOS("30").Exento = CONCEPTOS("30").total
                CONCEPTOS("30").gravado = CONCEPTOS("30").total - CONCEPTOS("30").Exento
            ElseIf Salario = 0 Then
                CONCEPTOS("EX30").total = 0
                CONCEPTOS("30").Exento = 0
                CONCEPTOS("30").gravado = CONCEPTOS("30").total - CONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    '
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            ' Computes concept 32. Except under key F05, a captured concept pays Cap1 days at
            ' SueldoDiario, else Cap2, else Cap3 as amounts. A non-captured concept, and every F05
            ' case, takes the first nonzero settlement source in this order: AntiguedadMonto,
            ' IndemnizacionMeses (as 30-day units), IndeminizacionDias, AntiguedadDias. If all
            ' four are 0, the concept keeps its prior values.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("32")
            If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 records the amount as an equivalent day count: 12000 at wage 400
                        ' gives 30.
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        CONCEPTO.total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months become 30-day units: 3 months gives Cap1 90, and at wage 400 a
                        ' total of 36000.
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Under F05, Cap3 serves as the daily rate instead of SueldoDiario, so Cap3
                    ' 500 with 20 IndeminizacionDias gives 10000. A captured F05 concept is
                    ' therefore recomputed here unless all four sources are 0.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
                        CONCEPTO.total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.total = mFINIQUITO.IndemnizacionMeses * 30 * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A, which is always fully taxable. When captured, the year count comes
    ''' from Cap1 and Total from Cap2; otherwise the years come from the settlement's
    ''' AntiguedadDias. When the years are positive and either the key is F03 or the worker's
    ''' Antiguedad is at least 15, Cap1 becomes years × (Antiguedad × 365) and Total that many days
    ''' at SueldoDiario, replacing captured values as well.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Salario As Double = CDbl(IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim AniosTrabajados As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                AniosTrabajados = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                'Saca años trabajados
                AniosTrabajados = mFINIQUITO.AntiguedadDias
                AniosTrabajados = AniosTrabajados / 365
                ' A fractional part of 0.49 or more rounds up to the next whole year; below that
                ' the fraction is kept. 1000 days is 2.74 years and becomes 3, while 900 days is
                ' 2.47 and stays 2.47.
                If AniosTrabajados - CDbl(Decimal.Truncate(CDec(AniosTrabajados))) >= 0.49 Then
                    AniosTrabajados = Decimal.Truncate(CDec(AniosTrabajados)) + 1
                Else
                    AniosTrabajados = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            If AniosTrabajados > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = AniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' An Antiguedad of 15 or more triggers the same formula whatever the settlement
                ' key.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = AniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is set only from a captured Cap1 amount; otherwise it keeps whatever Total it
    ''' already had.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("32B").Capturado Then CONCEPTOS("32B").total = CONCEPTOS("32B").Cap1
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            ' The daily rate is capped at twice the base: UMA_Diario when AplicaUma is "SI",
            ' SalarioMinimoDf otherwise. Without a capture, concept 33 is computed only for key
            ' F03 or a worker Antiguedad of at least 15; in every other case it is left as it was.
            Dim Salario As Double = CDbl(IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim AniosTrabajados As Double
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then 'PRIMA ANTIGUEDAD POR DIAS
                    ' With base 100 the cap is 200: a wage of 400 uses 200, and a wage of 150 uses
                    ' 150. A captured Cap1 is a day count at that rate; otherwise Cap2 is the
                    ' amount.
                    If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Salario * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AniosTrabajados = mFINIQUITO.Antiguedad
                    ' Years come from the settlement's Antiguedad. A fraction of 0.49 or more
                    ' rounds up and anything less is truncated, so 4.6 becomes 5 and 4.3 becomes
                    ' 4; unlike 32A, the fraction is never kept.
                    If AniosTrabajados - CDbl(Decimal.Truncate(CDec(AniosTrabajados))) >= 0.49 Then
                        AniosTrabajados = Decimal.Truncate(CDec(AniosTrabajados)) + 1
                    Else
                        AniosTrabajados = Decimal.Truncate(CDec(AniosTrabajados))
                    End If
                    If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total = capped rate × PrimaAntiguedad × years, with Cap1 holding
                        ' PrimaAntiguedad. Rate 200, PrimaAntiguedad 12 and 5 years give 12000.
                        mCONCEPTOS.Item("33").Total = (Salario * 2) * mFINIQUITO.PrimaAntiguedad * AniosTrabajados
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AniosTrabajados
                    End If
                End If
                ' Recomputes the same values as the F03 block, so an F03 settlement for a worker
                ' with Antiguedad of 15 or more ends with identical results.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AniosTrabajados = mFINIQUITO.Antiguedad
                    If AniosTrabajados - CDbl(Decimal.Truncate(CDec(AniosTrabajados))) >= 0.49 Then
                        AniosTrabajados = Decimal.Truncate(CDec(AniosTrabajados)) + 1
                    Else
                        AniosTrabajados = Decimal.Truncate(CDec(AniosTrabajados))
                    End If
                    If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Salario * 2) * mFINIQUITO.PrimaAntiguedad * AniosTrabajados
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AniosTrabajados
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' A captured Cap1 replaces Total. Captured or not, the current 40B Total is added to
            ' PGR1 and marked fully taxable. The driver calls this before
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_, which may later overwrite 40B's Total, Exento and
            ' Gravado; PGR1 keeps the amount added here.
            If CONCEPTOS("40B").Capturado Then
                CONCEPTOS("40B").total = CONCEPTOS("40B").Cap1
            End If
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("40B").Total
            CONCEPTOS("40B").Exento = 0
            CONCEPTOS("40B").Gravado = CONCEPTOS("40B").total - CONCEPTOS("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' A captured concept pays Cap2 when it is nonzero, otherwise Cap1, and only in that
            ' case copies the amount into 53E.
            If CONCEPTOS("41A").Capturado Then
                If CONCEPTOS("41A").Cap2 <> 0 Then
                    CONCEPTOS("41A").total = CONCEPTOS("41A").Cap2
                Else
                    CONCEPTOS("41A").total = CONCEPTOS("41A").Cap1
                End If
                CONCEPTOS("53E").total = CONCEPTOS("41A").total
            End If
            ' The 41A Total, captured or inherited, is added to PGR1 and treated as fully taxable.
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("41A").Total
            CONCEPTOS("41A").Exento = 0
            CONCEPTOS("41A").Gravado = CONCEPTOS("41A").total - CONCEPTOS("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS("41C").Capturado Then
                ' A captured Cap1 is paid as units of SueldoDiario, and the same amount overwrites
                ' concept 40B as fully taxable.
                CONCEPTOS("41C").total = CONCEPTOS("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("40B").Total = CONCEPTOS("41C").total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").total - CONCEPTOS("40B").Exento
            End If
            ' The 41C Total, captured or not, is added to PGR1 in full.
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("41C").total
            CONCEPTOS("41C").Exento = 0
            CONCEPTOS("41C").Gravado = CONCEPTOS("41C").total - CONCEPTOS("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 44 is fully exempt, and EX44 is set to its exempt amount, replacing any
            ' earlier EX44. When captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount.
            ' Otherwise it is the "54" balance, when present, plus this run's concept 42 Total.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS("EX44").total = CONCEPTO.Exento
            Else
                ' Because of the Nothing test, a worker without a "54" balance gets only concept
                ' 42 added to whatever Total and Exento the concept already held.
                If Not mSALDOS("54") Is Nothing Then
                    CONCEPTO.total = mSALDOS("54").Saldo
                    CONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                CONCEPTO.total = CONCEPTO.total + mCONCEPTOS("42").Total
                CONCEPTO.Exento = CONCEPTO.Exento + mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").total = CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Follows the same rules as concept 44 using balance "54A", except that EX44 is
            ' increased rather than replaced. 3000 exempt from 44 plus 2000 here gives EX44 5000,
            ' so this has to run after the concept 44 method.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS("EX44").total = mCONCEPTOS("EX44").Total + CONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    CONCEPTO.total = mSALDOS("54A").Saldo
                    CONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                CONCEPTO.total = CONCEPTO.total + mCONCEPTOS("42").Total
                CONCEPTO.Exento = CONCEPTO.Exento + mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").total = mCONCEPTOS("EX44").Total + CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim Salario As Double
        Dim Topeayudadespensa As Double
        Dim Diastrabajados As Integer
        Dim ValesDespensa As Double
        Dim ValesDespensaTasa As Double
        Dim ValesDespensaExento As Double

        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            Dim Vigentes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Vigentes = Vigentes + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            ' Days for the vouchers: DVIG is used only when DNOM is 0, otherwise DNOM. With both
            ' at 0 the count stays 0. SEPD and DPEND are then added.
            If CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total = 0 Then
                Diastrabajados = CONCEPTOS("DVIG").Total
            ElseIf CONCEPTOS("DVIG").Total = 0 And CONCEPTOS("DNOM").Total <> 0 Then
                Diastrabajados = CONCEPTOS("DNOM").Total
            ElseIf CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total <> 0 Then
                Diastrabajados = CONCEPTOS("DNOM").Total
            End If
            Diastrabajados = Diastrabajados + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            ' The base is UMA_Diario when 45's Exento_UMA is true, SalarioMinimoDf otherwise.
            Salario = CDbl(IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Topeayudadespensa = Salario * 30
            ' The exempt cap works out to base × days: base 100 over 15 days gives 3000/30×15 =
            ' 1500.
            Topeayudadespensa = (Topeayudadespensa / 30) * Diastrabajados
            ValesDespensa = 0
            CONCEPTOS("45").Total = ValesDespensa
            ' A captured Cap1 is the voucher amount and is treated as fully exempt, with no cap.
            ' Concept 49 carries the total and the exempt/taxable split, while 45 keeps only the
            ' amount.
            If CONCEPTOS("45").Capturado Then
                ValesDespensa = CONCEPTOS("45").Cap1
                CONCEPTOS("45").Total = ValesDespensa
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = ValesDespensa
                CONCEPTOS("49").Exento = ValesDespensa
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
            Else
                ' Worker types whose first character is "S" use gPARAMS02.ValesDespensaSp; all
                ' others use ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValesDespensaTasa = gPARAMS02.ValesDespensaSp
                Else
                    ValesDespensaTasa = gPARAMS02.ValesDespensaCp
                End If
                ' Amount = SueldoDiario × days × rate, so 400 × 15 × 0.1 = 600, which is under a
                ' cap of 1500 and fully exempt. An amount of 2000 would split into 1500 exempt and
                ' 500 taxable.
                ValesDespensa = TRABAJADOR.SueldoDiario * Diastrabajados * ValesDespensaTasa
                CONCEPTOS("45").Total = ValesDespensa
                ValesDespensaExento = IIf(CONCEPTOS("45").Total <= Topeayudadespensa,
                                          CONCEPTOS("45").Total,
                                          Topeayudadespensa)
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = ValesDespensaExento
                CONCEPTOS("49").Exento = ValesDespensaExento
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasTrabajados As Double
            Dim TopeayudadespensaAnual As Double
            Dim DiasNominaAnual As Double
            Dim DiasTotales As Double
            ' Total is zeroed first, so without a capture the concept pays nothing and adds
            ' nothing to PGR1.
            CONCEPTOS("45A").Total = 0
            ' LoadKardexBasico is called on the worker before any of its fields are read in this
            ' method.
            TRABAJADOR.LoadKardexBasico()
            Dim DiasDelMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            ' Days for the month are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC here includes
            ' the day count p_20A_VacacionesProporcion wrote, since the driver calls it earlier.
            DiasTrabajados = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasTrabajados = DiasTrabajados - CONCEPTOS("DAUS").Total
            DiasTrabajados = DiasTrabajados + CONCEPTOS("DIASO").Total
            DiasNominaAnual = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            DiasNominaAnual = DiasNominaAnual - ANUALES("DAUS").AcumuladoMensual
            DiasNominaAnual = DiasNominaAnual + ANUALES("DIASO").AcumuladoMensual
            DiasTotales = DiasTrabajados + DiasNominaAnual
            Dim Salario As Double = CDbl(IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            'tope anual
            TopeayudadespensaAnual = Salario * 30
            ' Math.Round with no mode rounds halves to even, so a cap of 3010.5 becomes 3010.
            TopeayudadespensaAnual = Math.Round(TopeayudadespensaAnual, 0)
            If CONCEPTOS("45A").Capturado Then
                ' Cap2 is paid as given, with no cap. Without Cap2, a Cap1 amount is prorated only
                ' for company key "003": category "C" divides by 30 and others divide by the days
                ' in PERIODO.FechaInicial's month. Cap1 900 over 20 days gives 600 with /30 and
                ' 580.65 with /31. For other companies Total stays 0.
                If CONCEPTOS("45A").Cap2 <> 0 Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap2
                Else
                    If TRABAJADOR.ClaveCompania.Trim = "003" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DiasTrabajados
                        Else
                            CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasDelMes * DiasTrabajados
                        End If
                    End If
                    ' The cap applies only to the Cap1 path: a prorated 600 against a cap of 500
                    ' is cut to 500.
                    If CONCEPTOS("45A").Total > TopeayudadespensaAnual Then
                        CONCEPTOS("45A").Total = TopeayudadespensaAnual
                    End If
                End If
            End If
            ' Whatever Total results is added to PGR1 and is fully taxable.
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("45A").Total
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' When captured, the first nonzero of Cap1, Cap2 and Cap3 is the amount. Otherwise the
            ' "64" balance is used when it exists; with no balance, Total is left as it was.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
            Else
                If Not mSALDOS("64") Is Nothing Then
                    CONCEPTO.total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only a captured value is applied; otherwise 49Z keeps its Total.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        'Formula usada para expresar el valor que genera del ISR ya sea positivo negativo o 0 (cero) y su aplicacion dependera de lo que se capture en 51 y 51A
        Try
            ' The settlement's AplicaPagoSubs flag reaches the helper through the driver. Any
            ' exception the helper raises is shown here, and the driver goes on to the next
            ' deduction.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    '
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured Cap1 takes priority. Otherwise 53 copies concept 45's Total, and a
            ' negative 45 gives 0. The driver runs this after p_45_ValesDespensa_FIN, which sets
            ' 45.
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
            Else
                If CONCEPTOS("45").Total < 0 Then
                    CONCEPTOS("53").Total = 0
                Else
                    CONCEPTOS("53").Total = CONCEPTOS("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FondoAcumulado As Double
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ' FondoAcumulado is what 54B has already accumulated for the year, and it is
            ' subtracted from the refund below.
            FondoAcumulado = mANUALES("54B").AcumuladoAnual
            CONCEPTO = mCONCEPTOS("54B")
            CONCEPTOS = mCONCEPTOS
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.total = CONCEPTO.Cap3
                Else
                    CONCEPTO.total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    ' Refund = balance 54 + balance 54A (0 when absent) + 2 × concept 42 −
                    ' FondoAcumulado, so 5000 + 5000 + 2×200 − 1000 = 9400. Without a 54 balance
                    ' nothing is computed, even if 54A exists, and Total is left unchanged.
                    CONCEPTO.total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0.0, mSALDOS("54A").Saldo) + CONCEPTOS("42").Total * 2 - FondoAcumulado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Salario As Double = CDbl(IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Reset to 0 so that any path not matched below charges no fee.
            CONCEPTOS("58").Total = 0
            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                If CONCEPTOS("DVIG").Total <> 0 Then
                    ' Visual Basic's And binds tighter than Or, so this reads: (category S and a
                    ' nonzero CuotaSindicalMonto and a company key outside 001, 002, 003, 004,
                    ' 006, 012 and 009) or (company 005 with a branch other than 005). The second
                    ' half needs neither category S nor a nonzero amount. Company 005 with
                    ' category S also passes the first half, whatever its branch.
                    If (TRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And ((TRABAJADOR.ClaveCompania.Trim <> "001") And (TRABAJADOR.ClaveCompania.Trim <> "002") And (TRABAJADOR.ClaveCompania.Trim <> "003") And (TRABAJADOR.ClaveCompania.Trim <> "004") And (TRABAJADOR.ClaveCompania.Trim <> "006") And (TRABAJADOR.ClaveCompania.Trim <> "012") And (TRABAJADOR.ClaveCompania.Trim <> "009")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If TRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company 003 in category S pays 3% of SueldoDiario per DNOM day,
                                ' so wage 400 over 15 days gives 180.
                                CONCEPTOS("58").Total = TRABAJADOR.SueldoDiario * 0.03 * CONCEPTOS("DNOM").Total
                            End If
                            If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS("DNOM").Total > 0 Then
                                ' Company 009 with DNOM days pays twice CuotaSindicalMonto minus
                                ' what 58A has accumulated for the month.
                                CONCEPTOS("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - ANUALES("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Applies only to companies 009 and 012, category S, with at least one DNOM day. A
            ' captured Cap1 is the amount; otherwise the month's 58A is topped up to 69, so 40
            ' already accumulated gives 29. At 69 or more, and in all other cases, Total is not
            ' changed.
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
    '
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Same pattern as 58A with a top-up to 5: 2 already accumulated this month gives 3,
            ' and at 5 or more Total is left unchanged.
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
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Charged only when concept 56 has a nonzero Total; otherwise 66 is 0. When captured,
            ' the first nonzero of Cap1, Cap2 and Cap3 is used, and 0 when all are 0. The driver
            ' calls this only when DVIG is above 0, and after d_56_CreditoInfonavit.
            If CONCEPTOS("56").Total <> 0 Then
                If CONCEPTOS("66").Capturado Then
                    If CONCEPTOS("66").Cap1 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf CONCEPTOS("66").Cap2 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf CONCEPTOS("66").Cap3 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else
                    ' The bimonthly accumulation is topped up to gPARAMS02.PolizaSeguroInfonavit:
                    ' a policy of 15 with 10 accumulated gives 5, and at or above the policy the
                    ' charge is 0.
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
    '
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' Only a captured Cap1 sets 99; otherwise its Total is kept.
            If CONCEPTOS("99").Capturado Then CONCEPTOS("99").Total = CONCEPTOS("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    '
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasInca As Integer = 0
            Dim DiasIncaTot As Integer = 0
            Dim xRows As DataRow()
            ' A captured Cap1 is the day count. Otherwise each absence row of type 'I' inside the
            ' window chosen below counts as one day.
            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                Dim FechaI As DateTime
                Dim FechaF As DateTime
                ' TipoCorteIncapacidades "A" uses the period's cut-off dates; any other value uses
                ' the period's own start and end.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If
                ' A last movement inside the window moves the start to that date, so earlier
                ' absences are not counted.
                If (TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF) Then FechaI = TRABAJADOR.FechaUltimoMov
                Dim tAus As DataTable = TRABAJADOR.GetAusentismos()
                Dim Faltas As String = ""
                If tAus IsNot Nothing Then
                    Faltas = "(fecha_ausentismo>=#" & Format(FechaI, "MM/dd/yyyy") & "#) AND " &
                             "(fecha_ausentismo<=#" & Format(FechaF, "MM/dd/yyyy") & "#) AND " &
                             "(tipo_ausentismo IN ('I'))"
                    xRows = tAus.Select(Faltas)
                    DiasInca = xRows.Length
                End If
                ' With no absence table the count is 0.
                CONCEPTOS("DINCAP").Total = DiasInca
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasFaltas As Integer = 0
            ' A captured Cap1 is the count. Otherwise counting happens only when PagoVigencia is
            ' "NO"; any other value leaves DIASF untouched.
            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Faltas As String
                    Dim xRows As DataRow()
                    Dim FechaI As DateTime
                    Dim FechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaI = PERIODO.FechaCorteInicial
                        FechaF = PERIODO.FechaCorteFinal
                    Else
                        FechaI = PERIODO.FechaInicial
                        FechaF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF) Then FechaI = TRABAJADOR.FechaUltimoMov
                    ' Counts the gdtFALTAS rows whose cve146 equals the trimmed worker key, with
                    ' quotes doubled for the filter literal.
                    Faltas = "(cve146='" & Replace(TRABAJADOR.Clave.Trim, "'", "''") & "')"
                    xRows = gdtFALTAS.Select(Faltas)
                    DiasFaltas = xRows.Length
                    ' Payroll type "1" is capped at 6, so 8 matching rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then DiasFaltas = 6
                    CONCEPTOS("DIASF").Cap1 = DiasFaltas
                    CONCEPTOS("DIASF").Total = DiasFaltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    '
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Diast As Integer = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 or the captured flag sets DVIG directly from Cap1.
            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' With PagoConfianza on, a month-end period of at least 15 days, for a worker type
                ' other than SA who worked more than 15 days, pays 15 days less vacation days, so
                ' DVAC 3 gives 12. Every other case pays DiasTrabajados − DVAC.
                If gPARAMS02.PagoConfianza Then
                    If (TRABAJADOR.TipoTrabajador.Trim <> "SA") And PERIODO.IsMesFin Then
                        If (PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15) Then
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
            ' A negative result, for example more vacation days than days worked, is clamped to 0.
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADORDATOS As DataTable
        Dim Faltas As String
        Dim xRows As DataRow()
        Dim DiasAusen As Integer
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Dim MesI As Integer
            Dim AnioI As Integer
            Dim FCI As Date
            Dim FCF As Date
            'Septimo existente
            MesI = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            AnioI = PERIODO.FechaCorteFinal.Year.ToString
            If MesI <= 0 Then
                MesI = 12
                AnioI = AnioI - 1
            End If
            FCI = "23" & "/" & CStr(MesI) & "/" & CStr(AnioI)
            FCF = "22" & "/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString
            DiasAusen = 0
            TRABAJADORDATOS = TRABAJADOR.GetAusentismos()
            If TRABAJADORDATOS IsNot Nothing Then
                ' Absences of types F, I, O, P, R, S and PE between the period's cut-off dates
                ' each count as one day; with no absence table the count is 0.
                Faltas = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                         "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                         "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                xRows = TRABAJADORDATOS.Select(Faltas)
                DiasAusen = xRows.Length
            End If
            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = DiasAusen
            ' DVIG is reduced by the absence count and floored at 0, so 15 − 2 gives 13. This has
            ' to run after DVIG has its value.
            CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Total - CONCEPTOS("DAUS").Total
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    '
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            ' Net pay is rounded to whole units, and the difference goes to REDO and into DEDU,
            ' keeping PERC − DEDU equal to TOTA. 1000.37 − 200 = 800.37 gives TOTA 800, REDO 0.37
            ' and DEDU 200.37, while 1000.62 − 200 gives TOTA 801, REDO −0.38 and DEDU 199.62.
            ' Halves round to even, so 800.5 becomes 800.
            Dim totT As Double = Math.Round(CONCEPTOS("TOTA").Total, 0)
            Dim remT As Double = CONCEPTOS("TOTA").Total - totT
            remT = Math.Round(remT, 2)
            CONCEPTOS("REDO").Total = remT
            CONCEPTOS("TOTA").Total = totT
            CONCEPTOS("DEDU").Total = CONCEPTOS("DEDU").Total + CONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    '
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The driver calls this right after concepts 32, 32A, 32B and 33 are set, so the
            ' helper sees their totals.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    '
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)
        ' Runs the whole settlement in a fixed order on one concept collection: day counters,
        ' perceptions, then the gross, exempt and taxable totals, then deductions and tax, then
        ' provisions and a final PERC and DEDU recount. Reordering breaks reads of values set
        ' earlier: p_21 depends on p_20A, d_53 on p_45 and d_66 on d_56.
        Try
            ' Day counters come first because perceptions such as p_45_ValesDespensa_FIN read
            ' DVIG, DNOM, SEPD and DPEND.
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
            ' SEPD is computed only for SEMANAL periods whose payroll type is not "6".
            If (mPERIODO.Categoria.Trim = "SEMANAL") And (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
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
            ' Overtime runs before the other PGR1 contributors; each of them adds its taxable
            ' share to the running PGR1 total.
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
            ' p_20A runs after p_20_VACACIONES_ and before p_21_PRIMA_VACACIONAL_FIN_, which
            ' relies on the concept 21 flag that p_20A sets. The DVAC it writes is read later by
            ' p_45A_ComplementoVales_FIN_.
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
            ' p_30 needs the annual collection, because its exemption limit subtracts EX30 already
            ' accumulated in the year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Comes after 32, 32A, 32B and 33 so the exemption helper sees their final totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C runs after p_40B, so any 40B values it writes replace those p_40B left.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers read DVIG, DNOM, SEPD and DPEND, all set by the day counters above.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Gross, exempt and taxable totals are computed here from the perceptions above,
            ' before deductions and tax are applied.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax runs after fnAplicaSaldoSyDeducciones and takes the settlement's AplicaPagoSubs
            ' flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' d_53 follows p_45_ValesDespensa_FIN, whose Total it copies.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 56 and 66 are computed only for workers with DVIG above 0. d_66 reads 56's
            ' Total, so it has to stay after d_56.
            If mCONCEPTOS("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is recomputed after deductions and provisions, then DEDU, before the final
            ' payment steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
