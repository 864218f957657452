' Computes one worker's severance settlement by filling a concept collection whose items are keyed
' by codes such as "10", "20A" and "DVIG" with day counts, earnings and deductions.
' ProcesarCalculoFiniquito runs the steps in order. It counts absence and incapacity days, then
' derives worked and payroll days from them. It then runs earnings, indemnity items, earnings
' totals, income tax, deductions, provisions and final totals. Methods pass data only through the
' items they read and write, so each step sees what the earlier steps left there. PGR1 collects
' taxable amounts by addition and EX-prefixed items carry exempt parts, so running a step twice
' adds its share twice.
Option Explicit On
Imports System.Object
Imports System.String
Imports ConsoftLogic
Imports System.Math
Imports System.Data
Imports LORVAVEX.EspIrIt.CalculoNominasRecibo
Imports LORVAVEX.EspIrIt
Imports LORVAVEX.EspIrIt.FuncionesGlobales
Imports LORVAVEX.EspIrIt.Querys
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Severance calculations on top of CLS_OBMEVAN. Each method reads and writes concept items by code,
''' setting Total and, where it applies, Exento and Gravado. Each method catches its own exceptions
''' and only shows a message box, so the caller continues with whatever values the failed step left
''' behind.
''' </summary>
Public Class CLS_OBMEVAN_fin
    Inherits CLS_OBMEVAN
    Private OPERACION As String
    ''' <summary>
    ''' Prices items 10 and 11 from hours in Cap1, at SueldoDiario / 8 times 2 and times 3. Prices
    ''' items 17 and 18 from days in Cap1 at twice SueldoDiario. Each is then split into Exento and
    ''' Gravado. Items 10, 17 and 18 share one exemption ceiling, used in that order: 17 may take
    ''' only what EX10 left, and 18 only what EX10 and EX17 left. Taxable parts are added to PGR1,
    ''' which this method only adds to and never resets.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mTrab As CLS_TRABAJADOR
            Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO

            mCPTOS = mCONCEPTOS
            mTrab = mTRABAJADOR
            mPer = mPERIODO

            With mCPTOS
                ' Only 10, 11 and EX10 are cleared first; 17, 18, EX17 and EX18 keep their prior
                ' values unless their own branches below overwrite them. Clearing EX10 matters
                ' because 17 and 18 subtract it from the shared ceiling even when item 10 was not
                ' captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim vCap As Integer
                ' The ceiling multiplier comes from item 10's Cap1 and is reused for 17 and 18:
                ' fewer than 9 gives 1, and 9 or more gives 2. With a daily base of 100, Exento2
                ' is 100 × 5 × 1 = 500 for Cap1 6 and 1000 for Cap1 10. When item 10 is entered as
                ' an amount in Cap2, its Cap1 is 0 and the multiplier is 1.
                vCap = IIf(.Item("10").Cap1 < 9, 1, 2)

                Dim Exento As Double
                Dim Exento2 As Double

                If .Item("10").Capturado = True Then

                    ' Cap1 and Cap2 are exclusive. Hours in Cap1 price the item, and an amount in
                    ' Cap2 is taken as is. If both are nonzero, neither branch runs and Total
                    ' stays at the 0 set above. SueldoDiario 400 and 6 hours give 400 / 8 × 2 × 6
                    ' = 600.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = (mTrab.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exento_UMA picks UMA_Diario or SalarioMinimoDf as the daily base of the
                    ' ceiling, but the full-exemption test just below always compares the wage
                    ' with SalarioMinimoDf.
                    Exento = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exento2 = Exento * 5 * vCap

                    ' At or below SalarioMinimoDf the whole amount is exempt, Gravado ends at 0
                    ' and nothing is added to PGR1.
                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the ceiling. With Total 600
                        ' and Exento2 500, half is 300, which is within the ceiling, so EX10 and
                        ' Exento are 300 and PGR1 gains 300. With Total 1200, half is 600, over
                        ' 500, so Exento is 500 and PGR1 gains 700.
                        If (.Item("10").Total / 2) <= Exento2 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = Exento2
                            .Item("PGR1").Total += .Item("10").Total - Exento2
                            .Item("10").Exento = Exento2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If


                End If
                ' Item 11 gets no exemption: all of it is Gravado and is added to PGR1.
                ' SueldoDiario 400 and 2 hours give 400 / 8 × 3 × 2 = 300.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = (mTrab.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Same Cap1/Cap2 rule as item 10, but Cap1 counts days at twice the full daily
                ' wage, so SueldoDiario 400 and 1 day give 800.
                If .Item("17").Capturado = True Then
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        .Item("17").Total = mTrab.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Exento = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exento2 = Exento * 5 * vCap

                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling left for 17 is Exento2 minus EX10. With Exento2 500 and EX10
                        ' 300, a Total of 800 has a half of 400, and 400 + 300 exceeds 500. So
                        ' EX17 and Exento become 200 and PGR1 gains 800 − 200 = 600.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= Exento2 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = Exento2 - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Exento2 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                If .Item("18").Capturado = True Then
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = mTrab.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Exento = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exento2 = Exento * 5 * vCap

                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Item 18 gets what EX10 and EX17 left of its ceiling. With Exento2 500,
                        ' EX10 300 and EX17 200 nothing is left, so Exento is 0 and all of 18 is
                        ' added to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= Exento2 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Exento2 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Exento2 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Item 10B uses an amount in Cap2 when it is positive; otherwise it prices hours in Cap1 at
    ''' SueldoDiario / 8 × 2, so 400 and 3 hours give 300. The whole amount is taxable and goes to
    ''' PGR1.
    ''' </summary>
    Public Function p_10B_HorasDobles_SemanaAnterior_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("10B").Capturado = True Then
                    If .Item("10B").Cap2 > 0 Then
                        .Item("10B").Total = .Item("10B").Cap2
                    Else
                        If .Item("10B").Cap1 > 0 Then .Item("10B").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10B").Cap1
                    End If

                End If

                ' A negative Total, whether captured or left from before, is raised to 0 before it
                ' reaches PGR1. When 10B is not captured, Total keeps its prior value and is still
                ' added to PGR1.
                If .Item("10B").Total < 0 Then .Item("10B").Total = 0

                .Item("PGR1").Total += .Item("10B").Total

                .Item("10B").Exento = 0

                .Item("10B").Gravado = .Item("10B").Total - .Item("10B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDobles_SemanaAnterior_Fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 10B at triple rate: Cap2 as an amount when positive, else Cap1 hours at
    ''' SueldoDiario / 8 × 3, so 400 and 4 hours give 600. All of it is taxable and added to PGR1.
    ''' </summary>
    Public Function p_11B_HorasTriples_SemanaAnterior_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("11B").Capturado = True Then
                    If .Item("11B").Cap2 > 0 Then
                        .Item("11B").Total = .Item("11B").Cap2
                    Else
                        If .Item("11B").Cap1 > 0 Then .Item("11B").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11B").Cap1
                    End If
                End If

                If .Item("11B").Total < 0 Then .Item("11B").Total = 0

                .Item("PGR1").Total += .Item("11B").Total

                .Item("11B").Exento = 0

                .Item("11B").Gravado = .Item("11B").Total - .Item("11B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_11B_HorasTriples_SemanaAnterior_Fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes item 19 as days × SueldoDiario × the PrimaDominical rate and exempts up to one
    ''' daily base per day, sending the excess to PGR1. A count in Cap2 is priced directly. A count
    ''' in Cap1 is priced only after the worker passes the exclusion lists and the rest-day check
    ''' below.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO

            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPto = mCONCEPTOS


            With mCPto
                ' The block runs when either count is nonzero or the item is captured; with all
                ' three false, 19 and EX19 keep their previous values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                    ' Cap2 wins over Cap1, and this path skips the exclusion checks. With Cap2 2,
                    ' SueldoDiario 400 and a PrimaDominical of 0.25, Total is 200. With a base of
                    ' 100 the ceiling is 2 × 100 = 200, Total is not above it, so all 200 is
                    ' exempt.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim Exento As Double
                        Exento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Exento * .Item("19").Cap2 Then
                            .Item("EX19").Total = Exento * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (Exento * (.Item("19").Cap2))
                            .Item("19").Exento = Exento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    Else
                        If .Item("19").Cap1 <> 0 Then

                            ' Only a whole listed key matches, and a blank key never does. For
                            ' example, "S" is not found in "SA,SB".
                            If mTrab.TipoTrabajador.Trim <> "" AndAlso InStr("," & Microsoft.VisualBasic.Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTrab.TipoTrabajador.Trim & ",") <> 0 Then
                                ' Leaving through Exit Function clears Capturado but keeps
                                ' whatever Total and EX19 already held, so an excluded worker's
                                ' prior amounts stay in the collection.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same whole-key match as the worker-type test above, here against the
                            ' department list.
                            If mTrab.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Microsoft.VisualBasic.Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTrab.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same whole-key match, here against the position list.
                            If mTrab.ClavePuesto.Trim <> "" AndAlso InStr("," & Microsoft.VisualBasic.Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTrab.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose trimmed Descanso1 or Descanso2 equals DOMINGO is
                            ' excluded in the same way.
                            If mTrab.Descanso1.Trim = "DOMINGO" Or mTrab.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If


                            ' Same pricing and split as the Cap2 path, counted by Cap1. Three days
                            ' at SueldoDiario 400 and 0.25 give 300; with base 100 the ceiling is
                            ' 300, so all of it is exempt. With SueldoDiario 600 the Total is 450,
                            ' so 300 is exempt and 150 goes to PGR1.
                            .Item("19").Total = .Item("19").Cap1 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim Exento As Double
                            Exento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (Exento * .Item("19").Cap1) Then
                                .Item("EX19").Total = Exento * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (Exento * .Item("19").Cap1)
                                .Item("19").Exento = Exento * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay, item 20A, and passes its day count on. Cap1 ends as days
    ''' and DVAC takes that count. When item 21 has no Cap3 and is not captured, its Cap1 is seeded
    ''' with the same days and marked captured, so p_21_PRIMA_VACACIONAL_FIN_ takes its captured
    ''' branch. F09 settlements read days from a table by whole years of service instead of
    ''' prorating.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADORc
        mTrab = mTRABAJADOR
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        mCPTOS = mCONCEPTOS
        Try

            ' Captured input is priced as days in Cap1 × SueldoDiario, or taken as the amount in
            ' Cap2 when Cap1 is 0. Either way it is all taxable and added to PGR1.
            If mCPTOS.Item("20A").Capturado = True Then
                If mCPTOS.Item("20A").Cap1 <> 0 Then
                    mCPTOS.Item("20A").Total = mCPTOS.Item("20A").Cap1 * mTrab.SueldoDiario
                Else
                    mCPTOS.Item("20A").Total = mCPTOS.Item("20A").Cap2
                End If
                mCPTOS.Item("PGR1").Total += mCPTOS.Item("20A").Total
                mCPTOS.Item("20A").Exento = 0
                mCPTOS.Item("20A").Gravado = mCPTOS.Item("20A").Total - mCPTOS.Item("20A").Exento
            Else
                ' Any key other than F09 after trimming, an empty one included, prorates from the
                ' last anniversary.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim DiasVacaciones As Double = 0
                    Dim FechaAniversario As Date

                    ' The span starts at the anniversary returned by fnUltimoAniversario; if the
                    ' leaving date falls before it, the start moves back one year.
                    FechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < FechaAniversario Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If
                    ' Both ends count, so a span starting and ending on the same day is 1 day.
                    Dim DiasAPagar As Integer = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1

                    Dim vv As Double = mTrab.PrestacionVacaciones / 365
                    Dim DV As Integer = DiasAPagar
                    Dim DVA, PPV As Double
                    DVA = DiasVacaciones
                    ' Days earned = PrestacionVacaciones / 365 × days in the span.
                    ' PrestacionVacaciones 12 over 73 days gives 2.4 days; at SueldoDiario 400,
                    ' DiasVac is 960, which becomes 20A's Total and is added to PGR1.
                    DVA = DVA + (vv * DV)

                    Dim DiasVac As Double
                    DiasVac = DVA * mTrab.SueldoDiario

                    PPV = (DiasVac + mCPTOS.Item("20A").Total) * (mTrab.PrestacionPrimaVacacional / 100)

                    mCPTOS.Item("20A").Cap1 = DVA

                    mCPTOS.Item("20A").Total = DiasVac

                    mCPTOS.Item("PGR1").Total += DiasVac
                    mCPTOS.Item("20A").Exento = 0
                    mCPTOS.Item("20A").Gravado = mCPTOS.Item("20A").Total - mCPTOS.Item("20A").Exento
                    ' Clearing 21's Cap1 and Capturado lets the seeding after this If set them
                    ' from 20A's days, unless 21 has a Cap3.
                    mCPTOS.Item("21").Cap1 = 0
                    mCPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    ' F09 counts days from hire to leaving date with both ends included, turns
                    ' them into whole years and looks up the day count for that year count.
                    Dim DiasAPagar As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Dim DA As Integer = DiasAPagar

                    ' Integer division keeps whole years only, so 547 and 548 days both give 1
                    ' year. Less than a full year gives 0 and is raised to 1 below.
                    DA = (DiasAPagar \ 365)
                    DA = Decimal.Truncate(DA)

                    DA = IIf(DA <= 0, 1, DA)

                    Dim DVA As Double

                    DVA = 0

                    ' FactoresDiferentes receives the company key, the fixed codes SAE and SA, and
                    ' the year count; only the first returned row is read.
                    Dim dtGanancia As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DA)
                    Dim Rs As DataRow
                    If Not IsNothing(dtGanancia) AndAlso dtGanancia.Rows.Count > 0 Then
                        ' An empty result table gives 0 days, as does a null column.
                        Rs = dtGanancia.Rows(0)
                        DVA = IIf(Not IsDBNull(Rs("VACACIONES_DIF")), Rs("VACACIONES_DIF"), 0)
                    End If

                    mCPTOS.Item("20A").Cap1 = DVA

                    ' On this path the amount is not added to PGR1, and item 21 is left as it was
                    ' for the seeding below.
                    mCPTOS.Item("20A").Total = (DVA * mTrab.SueldoDiario)
                    mCPTOS.Item("20A").Exento = 0
                    mCPTOS.Item("20A").Gravado = mCPTOS.Item("20A").Total - mCPTOS.Item("20A").Exento

                End If
            End If
            ' DVAC takes 20A's Cap1 on every path; on the captured amount path Cap1 is 0, so DVAC
            ' becomes 0.
            mCPTOS.Item("DVAC").Total = mCPTOS.Item("20A").Cap1
            ' Seeding happens only when 21 has no Cap3, no Cap1 and is not captured; otherwise 21
            ' keeps its own input.
            If mCPTOS.Item("21").Cap3 = 0 And mCPTOS.Item("21").Capturado = False Then
                If mCPTOS.Item("21").Cap1 = 0 And mCPTOS.Item("21").Capturado = False Then
                    mCPTOS.Item("21").Cap1 = mCPTOS.Item("20A").Cap1
                    mCPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance, item 20B, as days × SueldoDiario, all taxable and not
    ''' added to PGR1 here. Days come from Cap1 when captured. Otherwise, and only when PagaVac is
    ''' SI, they come from the first row of gdtVACACIONESSALDOS for the worker; with no row the
    ''' balance is 0.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim aRows() As DataRow
                ' The three counters are Integer, so fractional days are rounded on assignment
                ' with VB's round-half-to-even conversion: 2.5 becomes 2 and 3.5 becomes 4.
                Dim vSaldo As Integer = 0, vPrestacion As Integer = 0, vDuracion As Integer = 0
                If .Item("20B").Capturado = True Then
                    vSaldo = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        aRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If aRows.Length > 0 Then
                            vSaldo = aRows(0).Item("SALDO")
                            vPrestacion = aRows(0).Item("PRESTACION")
                            vDuracion = aRows(0).Item("DURACION")
                            .Item("20B").Cap1 = vSaldo
                            .Item("20B").Cap2 = vPrestacion
                            .Item("20B").Cap3 = vDuracion
                        End If
                    End If

                End If
                ' Cap1 to Cap3 are rewritten from the locals on every path, so on the captured
                ' path Cap2 and Cap3 end at 0 and Cap1 holds the rounded day count.
                .Item("20B").Cap1 = vSaldo
                .Item("20B").Cap2 = vPrestacion
                .Item("20B").Cap3 = vDuracion
                ' Five days at SueldoDiario 400 give 2000, all of it Gravado.
                .Item("20B").Total = vSaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between two helpers. The captured branch is taken when 21 is captured or has a Cap3,
    ''' which p_20A_VacacionesProporcion arranges by seeding 21's Cap1 with its day count. Only when
    ''' neither holds is the proportional helper used.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim mCPtoAnuales As CLS_COLLECTION_CONCEPTOS

            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPto = mCONCEPTOS
            mCPtoAnuales = mCONCEPTOSANUALES

            If mCPto.Item("21").Capturado = True Or mCPto.Item("21").Cap3 <> 0 Then

                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, mPer, mCPto, mCPtoAnuales)


            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, mPer, mCPto, mCPtoAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the year-end bonus, item 30, and its exemption. Captured values are amounts, not
    ''' days: Cap1 first, then Cap2, else 0. Non-captured settlements other than F09 prorate
    ''' PrestacionAguinaldo over days from the start of the leaving year, or from the hire date,
    ''' less absences. F09 reads a day count by whole years. The exemption ceiling is 30 daily bases
    ''' less the year's accumulated EX30.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADOR
        Dim mCPto As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO
        Try
            mCPto = mCONCEPTOS
            mTrab = mTRABAJADOR
            mPer = mPERIODO

            With mCPto

                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    ' Any key other than F09 after trimming takes the prorated path.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim FechaI As Date

                        '    - Si fue contratado dentro del año actual, se paga desde su fecha de ingreso
                        '    - Si ya tiene mas de 1 año de antiguedad a la fecha de baja,  se proporcionaliza desde el 1ro de Enero
                        '    - Si es último año de contratación, pero tiene menos de 1 año de antiguedad a la fecha de baja,  se proporcionaliza desde su Fecha de ingreso

                        FechaI = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A hire date on or after 1 January of the leaving year moves the start of
                        ' the span to the hire date.
                        If mFINIQUITO.FechaIngreso >= FechaI Then
                            FechaI = mFINIQUITO.FechaIngreso
                        End If
                        Dim Dtt As DataTable
                        Dim Ausents As String
                        Dim TotFaltas As Integer

                        ' With no absences table TotFaltas stays 0; only types F, P, X and S
                        ' inside the span reduce the days.
                        Dtt = mTrab.GetAusentismos()
                        If Not IsNothing(Dtt) Then
                            Ausents = "(fecha_ausentismo>=#" & Format$(FechaI, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            TotFaltas = Dtt.Select(Ausents).Length
                        End If

                        ' DateDiff leaves out the end day, and absences are taken off before the
                        ' day added below.
                        Dim DiasAPagar As Integer = DateDiff(DateInterval.Day, FechaI, mFINIQUITO.FechaBaja)

                        Dim DA As Integer = DiasAPagar

                        DA = DA - TotFaltas

                        ' One day is added so both ends are counted. A leaving date before the
                        ' start gives 0.
                        If mFINIQUITO.FechaBaja >= FechaI Then
                            DA = DA + 1
                        Else
                            DA = 0
                        End If

                        Dim vv As Double = mTrab.PrestacionAguinaldo / 365
                        Dim DV As Integer = DA
                        Dim AGUI As Double

                        ' With FechaI on 1 Jan, leaving on 31 Jan and no absences: 30 + 1 = 31
                        ' days. With PrestacionAguinaldo 15 that is 15/365 × 31 ≈ 1.274 days, and
                        ' SueldoDiario 400 gives about 509.59.
                        AGUI = vv * DV * mTrab.SueldoDiario

                        ' Cap1 holds earned days, not the amount, so 30's Cap1 means an amount
                        ' when captured and days when computed.
                        .Item("30").Cap1 = vv * DV

                        .Item("30").Total = AGUI

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' F09 uses the same whole-year count as 20A: days with both ends included,
                        ' divided by 365 with the remainder dropped, and at least 1.
                        Dim DiasAPagar As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Dim DA As Integer = DiasAPagar

                        DA = (DiasAPagar \ 365)
                        DA = Decimal.Truncate(DA)

                        DA = IIf(DA <= 0, 1, DA)

                        Dim DV As Integer = 0
                        Dim AGUI As Double

                        Dim dtGanancia As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DA)
                        Dim Rs As DataRow
                        If Not IsNothing(dtGanancia) AndAlso dtGanancia.Rows.Count > 0 Then
                            Rs = dtGanancia.Rows(0)
                            ' An empty table or a null AGUINALDO_DIF gives 0 days and a 0 amount.
                            DV = IIf(Not IsDBNull(Rs("AGUINALDO_DIF")), Rs("AGUINALDO_DIF"), 0)
                        End If

                        AGUI = DV * mTrab.SueldoDiario

                        .Item("30").Cap1 = DV

                        .Item("30").Total = AGUI

                    End If
                End If
                ' Ceiling = 30 × the base, less the year's accumulated EX30, floored at 0. With
                ' UMA_Diario 100 and 1000 already exempt this year the ceiling is 2000; a Total of
                ' 2500 then gives Exento 2000 and Gravado 500.
                Dim vUmadiaria As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                vUmadiaria = vUmadiaria - (mANUALES.Item("EX30").AcumuladoAnual)
                vUmadiaria = IIf(vUmadiaria < 0, 0, vUmadiaria)

                ' A Total exactly equal to the remaining ceiling is fully exempt.
                If .Item("30").Total > vUmadiaria And vUmadiaria > 0 Then
                    .Item("EX30").Total = vUmadiaria
                    .Item("30").Exento = vUmadiaria
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= vUmadiaria And vUmadiaria > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf vUmadiaria = 0 Then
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
    ''' Computes indemnity item 32. When captured and the settlement is not F05, it prices days in
    ''' Cap1 × SueldoDiario, else takes Cap2, else Cap3 as an amount. Otherwise the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias and AntiguedadDias sets
    ''' Cap1 in days and sets Total. F05 keeps the same order but prices with Cap3 instead of
    ''' SueldoDiario. Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS("32")
                ' F05 always goes to the Else, so a captured F05 settlement still uses Cap3 as the
                ' daily rate instead of the captured amounts.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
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
                        ' The order of precedence matters, since a nonzero AntiguedadMonto hides
                        ' the month and day fields. With IndemnizacionMeses 3 and SueldoDiario
                        ' 400, Cap1 is 90 days and Total is 36000. With every field at 0 the item
                        ' keeps its prior Cap1 and Total.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 turns the fixed amount back into days: 12000 at SueldoDiario
                            ' 400 gives 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05, Cap3 is the daily rate, so IndemnizacionMeses 3 with Cap3 500
                        ' gives 90 days and 45000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes item 32A. Captured input uses Cap1 as an amount, else Cap2, else 0. Otherwise 32A
    ''' is computed for F03 settlements, and computed again, overwriting, for workers with
    ''' Antiguedad of 15 or more; anyone else keeps the prior Total. The result is fully taxable and
    ''' added to PGR3.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
            mCPTOS = mCONCEPTOS
            Dim CalcINDEMNI20DAS As Double
            Dim vUma As Double

            vUma = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("32A").Capturado = True Then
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
                ' Years = AntiguedadDias / 365; a fraction of 0.49 or more rounds up, and a
                ' smaller one is kept as is. 2010 days give 5.507, rounded to 6; 2000 days give
                ' 5.479, kept. Cap1 = years × Antiguedad × 365 and Total = SueldoDiario × Cap1.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    CalcINDEMNI20DAS = mFINIQUITO.AntiguedadDias
                    CalcINDEMNI20DAS = CalcINDEMNI20DAS / 365
                    If (CalcINDEMNI20DAS - Decimal.Truncate(CalcINDEMNI20DAS)) >= 0.49 Then
                        CalcINDEMNI20DAS = Decimal.Truncate(CalcINDEMNI20DAS) + 1
                    Else
                        CalcINDEMNI20DAS = (mFINIQUITO.AntiguedadDias / 365)
                    End If
                    mCONCEPTOS("32A").Cap1 = CalcINDEMNI20DAS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                End If
                ' Same formula as the F03 branch; when both conditions hold this one runs second
                ' with the same inputs and gives the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    CalcINDEMNI20DAS = mFINIQUITO.AntiguedadDias
                    CalcINDEMNI20DAS = CalcINDEMNI20DAS / 365
                    If (CalcINDEMNI20DAS - Decimal.Truncate(CalcINDEMNI20DAS)) >= 0.49 Then
                        CalcINDEMNI20DAS = Decimal.Truncate(CalcINDEMNI20DAS) + 1
                    Else
                        CalcINDEMNI20DAS = (mFINIQUITO.AntiguedadDias / 365)
                    End If
                    mCONCEPTOS("32A").Cap1 = CalcINDEMNI20DAS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            ' PGR3 is added to even when 32A keeps a prior Total.
            mCPTOS("PGR3").Total += mCPTOS("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured 32B is set, from Cap1; otherwise Total is untouched, and Exento and Gravado
    ''' are not set here.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 33 with a daily base capped at twice the chosen base, which is UMA_Diario when
    ''' AplicaUma is SI and SalarioMinimoDf otherwise. Captured input prices Cap1 days at the capped
    ''' base, else takes Cap2 as an amount. Otherwise, for F03 settlements and for workers with
    ''' Antiguedad of 15 or more, Total = capped base × PrimaAntiguedad × whole years.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim CalcPRIMAANTI As Double
            Dim vUma As Double

            vUma = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' With a base of 100 the cap is 200, so SueldoDiario 400 is priced at 200 and
                    ' SueldoDiario 150 at 150.
                    If mTRABAJADOR.SueldoDiario > (vUma * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (vUma * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Unlike 32A, a fraction below 0.49 is truncated. Antiguedad 4.6 gives 5
                    ' years; with the cap at 200 and PrimaAntiguedad 12, Total is 200 × 12 × 5 =
                    ' 12000, and Cap1 stores the 12.
                    CalcPRIMAANTI = mFINIQUITO.Antiguedad
                    If (CalcPRIMAANTI - Decimal.Truncate(CalcPRIMAANTI)) >= 0.49 Then
                        CalcPRIMAANTI = Decimal.Truncate(CalcPRIMAANTI) + 1
                    Else
                        CalcPRIMAANTI = Decimal.Truncate(CalcPRIMAANTI)
                    End If
                    If mTRABAJADOR.SueldoDiario > (vUma * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((vUma * 2) * mFINIQUITO.PrimaAntiguedad) * CalcPRIMAANTI
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * CalcPRIMAANTI
                    End If

                End If
                ' Repeats the F03 computation for long service, and with both conditions true the
                ' result is the same. With neither true, 33 is unchanged, and no Exento or Gravado
                ' is set here.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    CalcPRIMAANTI = mFINIQUITO.Antiguedad
                    If (CalcPRIMAANTI - Decimal.Truncate(CalcPRIMAANTI)) >= 0.49 Then
                        CalcPRIMAANTI = Decimal.Truncate(CalcPRIMAANTI) + 1
                    Else
                        CalcPRIMAANTI = Decimal.Truncate(CalcPRIMAANTI)
                    End If
                    If mTRABAJADOR.SueldoDiario > (vUma * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((vUma * 2) * mFINIQUITO.PrimaAntiguedad) * CalcPRIMAANTI
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * CalcPRIMAANTI
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount; otherwise the prior Total stays. Either way it is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mTrab As CLS_TRABAJADORc

            mCPtos = mCONCEPTOS
            mTrab = mTRABAJADOR

            With mCPtos
                If .Item("40B").Capturado = True Then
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
    ''' When captured, 41A takes Cap2 over Cap1 and copies the result into 53E's Total. PGR1 gains
    ''' 41A's Total even when 41A is not captured.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado = True Then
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
    ''' A captured 41C is Cap1 days × SueldoDiario, and the same amount replaces 40B's Total, Exento
    ''' and Gravado. The driver runs 40B before this, so 40B's earlier share of PGR1 stays while 41C
    ''' adds its own.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mTrab As CLS_TRABAJADORc

            mCPtos = mCONCEPTOS
            mTrab = mTRABAJADOR


            With mCPtos
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTrab.SueldoDiario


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
    ''' Savings-fund payout 44 is fully exempt. Captured input takes the first nonzero of Cap1, Cap2
    ''' and Cap3. Otherwise it is the 54 balance plus 42's current Total; with no 54 balance, 42 is
    ''' added to whatever Total and Exento already held. EX44 is assigned, not added to, so this
    ''' must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds its share.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' A balance of 5000 and a 42 Total of 200 give a Total and Exento of 5200.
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
    ''' The company share, 44A, follows the same rules with the 54A balance, and its exempt amount
    ''' is added to EX44 on top of 44's.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    ' With no 54A balance, 42's Total is still added to 44A's prior Total and
                    ' Exento.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 45 from days in the period. Days are DNOM when nonzero, else DVIG, plus SEPD
    ''' and DPEND, and the exemption ceiling is one daily base per day. Captured input takes Cap1,
    ''' replaced by Cap2 when nonzero. Otherwise the amount is SueldoDiario × days × the
    ''' ValesDespensaSp or ValesDespensaCp rate.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Try

            Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mCAnuales As CLS_COLLECTION_CONCEPTOS

            Dim Exento As Double

            Dim ExentoDevengado As Double
            Dim CalcVales As Double

            Dim TotDias As Integer

            mPER = mPERIODO
            mTRAB = mTRABAJADOR

            CalcVales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            CalcVales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

            mCPTOS = mCONCEPTOS
            mCAnuales = mANUALES

            With mCPTOS
                ' DNOM wins whenever it is nonzero; when both are zero TotDias starts at 0 and
                ' only SEPD and DPEND count.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    TotDias = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    TotDias = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    TotDias = .Item("DNOM").Total
                End If

                TotDias = TotDias + .Item("SEPD").Total + .Item("DPEND").Total

                ' Exento_UMA selects UMA_Diario or SalarioMinimoDf as the daily base of the
                ' ceiling.
                Exento = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim CalcSaldoAFavor As Double

                ' ExentoDevengado reduces to base × TotDias, so a base of 100 and 15 days give
                ' 1500.
                ExentoDevengado = Exento * 30
                ExentoDevengado = (ExentoDevengado / 30) * TotDias
                CalcSaldoAFavor = 0
                .Item("45").Total = CalcSaldoAFavor
                If .Item("45").Capturado = True Then
                    CalcSaldoAFavor = .Item("45").Cap1
                    If .Item("45").Cap2 <> 0 Then CalcSaldoAFavor = .Item("45").Cap2
                Else
                    Dim PrctValeDesp As Double

                    ' Only the first character of the trimmed TipoTrabajador decides the rate: S
                    ' selects ValesDespensaSp, and anything else, an empty type included, selects
                    ' ValesDespensaCp.
                    If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PrctValeDesp = gPARAMS02.ValesDespensaSp
                    Else
                        PrctValeDesp = gPARAMS02.ValesDespensaCp
                    End If

                    ' SueldoDiario 400, 15 days and a rate of 0.10 give 600.
                    CalcSaldoAFavor = mTRAB.SueldoDiario * TotDias * PrctValeDesp

                End If
                .Item("45").Total = CalcSaldoAFavor
                ' The exempt split runs only for a nonzero amount not given in Cap2; with Cap2
                ' set, EX49, EXEN and PGR1 are not touched.
                If CalcSaldoAFavor <> 0 And .Item("45").Cap2 = 0 Then
                    If ExentoDevengado > 0 Then
                        If CalcSaldoAFavor + mANUALES("45").AcumuladoMensual > ExentoDevengado Then
                            CalcSaldoAFavor = ExentoDevengado
                        End If
                    End If

                    If CalcSaldoAFavor - Decimal.Truncate(CalcSaldoAFavor) > 0.5 Then
                        CalcSaldoAFavor = Decimal.Truncate(CalcSaldoAFavor) + 1
                    Else
                        CalcSaldoAFavor = Decimal.Truncate(CalcSaldoAFavor)
                    End If

                    Dim CalcExentoDevengado As Double

                    ' If the amount plus this month's accumulated amount fits under the limit, all
                    ' of 45's Total is exempt. Otherwise the limit less the accumulated amount is
                    ' exempt, floored at 0.
                    CalcExentoDevengado = IIf(((.Item("45").Total + mANUALES("45").AcumuladoMensual) <= ExentoDevengado), .Item("45").Total, Math.Max(0, ExentoDevengado - mANUALES("45").AcumuladoMensual))

                    ' With a ceiling of 1500, 600 already accumulated this month and a Total of
                    ' 1200, the sum of 1800 exceeds 1500, so 900 is exempt, EXEN gains 900 and
                    ' PGR1 gains 300. The exempt figure is recorded on item 49, whose Gravado is
                    ' its own Total less that figure.
                    .Item("EX49").Total = CalcExentoDevengado
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = CalcExentoDevengado
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If
            End With

        Catch ex As Exception
            ' mTRAB is declared outside the Try so the message can name the worker.
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 45A as a fully taxable amount, and only captured input produces one. Cap2 is used
    ''' as an amount. Otherwise Cap1, a monthly amount, is prorated over 30 by the period's days and
    ''' capped at 30 daily bases rounded to whole units. Without capture the Total is 0, which is
    ''' still added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mAnu As CLS_COLLECTION_CONCEPTOS
                Dim mPer As CLS_PERIODO
                mAnu = mANUALES
                mPer = mPERIODO

                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim DiasQnaCompleto As Double = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                Dim DiasDelMes As Double
                Dim DiasAcumuladosMens As Double
                ' Period days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO.
                DiasDelMes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasDelMes = DiasDelMes - .Item("DAUS").Total
                DiasDelMes = DiasDelMes + .Item("DIASO").Total
                DiasAcumuladosMens = mAnu.Item("DVIG").AcumuladoMensual + mAnu.Item("DVAC").AcumuladoMensual + mAnu.Item("SEPD").AcumuladoMensual + mAnu.Item("DPEND").AcumuladoMensual
                DiasAcumuladosMens = DiasAcumuladosMens - mAnu.Item("DAUS").AcumuladoMensual
                DiasAcumuladosMens = DiasAcumuladosMens + mAnu.Item("DIASO").AcumuladoMensual
                Dim DiasTrab As Double
                DiasTrab = DiasDelMes + DiasAcumuladosMens

                Dim Uma As Double
                ' AplicaUma SI selects UMA_Diario; any other value selects SalarioMinimoDf.
                Uma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim pUma As Double
                pUma = Uma * 30

                ' Math.Round rounds half to even, so 3016.5 becomes 3016 and 3017.5 becomes 3018.
                pUma = Math.Round(pUma, 0)
                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 3000 over 10 days gives 1000; with a cap of 3017, a 31-day figure
                        ' of 3100 is cut to 3017.
                        .Item("45A").Total = ((.Item("45A").Cap1 / 30) * DiasDelMes)
                        If .Item("45A").Total > pUma Then
                            .Item("45A").Total = pUma
                        End If
                    End If
                Else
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
    ''' Savings-box payout 49Y takes the first nonzero of Cap1, Cap2 and Cap3 when captured, and
    ''' otherwise the 64 balance. With no 64 balance Total is unchanged, and no exempt split is
    ''' made.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 49Z is set only when captured, from the first nonzero Cap; otherwise Total is untouched.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable entry point for the income-tax step; CalculaISRFiniquitoIncisoC does the work,
    ''' with AplicaPagoSubs supplied by the driver from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN" & ": " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53 takes Cap1 when captured and otherwise mirrors 45's Total, with a negative value floored
    ''' at 0.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' Refund 54B takes the first nonzero Cap when captured. Otherwise it is the 54 balance, plus
    ''' the 54A balance when present, plus twice 42's Total, less the year's accumulated 54B.
    ''' Balances of 5000 and 5000, a 42 Total of 200 and 1000 accumulated give 9400. Without a 54
    ''' balance Total is unchanged, even if 54A exists.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim AcFondoAho As Double
            AcFondoAho = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = (mSALDOS("54").Saldo) + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - AcFondoAho
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes deduction 56. Captured input takes the first nonzero Cap. Otherwise, when
    ''' Tipo_mov_infonavit is not 1 and TipoCredito is 1 to 4, days are counted and priced by credit
    ''' type. Tipo_mov_infonavit 1 gives 0, and any other credit type leaves Total unchanged. The
    ''' driver calls this only when DVIG is positive.
    ''' </summary>
    Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCPtos As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO
        Dim mAnu As CLS_COLLECTION_CONCEPTOS
        Dim salMin As Double = 0
        Dim SA As Double
        Dim DiasTrab As Double
        Dim MI As Double


        Dim factbim As Double

        Dim Infonavit As CLS_CONCEPTO
        Try
            mPer = mPERIODO
            mAnu = mANUALES

            mTrab = mTRABAJADOR

            Dim totdias As Double

            ' totdias is the number of days in the month of the period start, and type 2 prorates
            ' over it.
            totdias = DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)

            Infonavit = mCONCEPTOS("56")

            If Infonavit.Capturado = True Then
                If Infonavit.Cap1 <> 0 Then
                    Infonavit.Total = Infonavit.Cap1
                Else
                    If Infonavit.Cap2 <> 0 Then
                        Infonavit.Total = Infonavit.Cap2
                    Else
                        If Infonavit.Cap3 <> 0 Then
                            Infonavit.Total = Infonavit.Cap3
                        Else
                            Infonavit.Total = 0
                        End If
                    End If
                End If
            Else

                'Calculo de infonavit

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' Proportional credits start from DiasCalculoInfonavit and subtract each
                        ' gdtFALTAS row of tipo F, O, P, R or S and each gdtINCAPACIDADES row of
                        ' tipo I, M or T, from FechaIniciaCredito to the period end, floored at 0.
                        ' Other credits use DVIG + DVAC + DIASC + DPEND + SEPD.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            DiasTrab = mTRABAJADOR.DiasCalculoInfonavit
                            Dim TotFaltas As Integer
                            Dim vAusent As String
                            Dim DtRows() As DataRow
                            vAusent = "(cve146='" & mTrab.Clave.Trim & "') and (fha194>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            DtRows = gdtFALTAS.Select(vAusent)
                            TotFaltas = DtRows.Length

                            '''' INCAPACIDADES
                            vAusent = "(CLAVE_TRABAJADOR='" & mTrab.Clave.Trim & "') and (FECHA>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            DtRows = gdtINCAPACIDADES.Select(vAusent)
                            TotFaltas += DtRows.Length


                            DiasTrab = DiasTrab - TotFaltas


                            If DiasTrab <= 0 Then
                                DiasTrab = 0
                            End If

                        Else
                            DiasTrab = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            Dim ValorCredito As Double

                            ' Credits granted on or before the fixed cutoff date look up a
                            ' gdtDESCUENTOsINFONAVIT row whose range contains SueldoIntegrado /
                            ' base. ValorCredito 20, 25 or 30 is then replaced by that row's
                            ' column of the same name, and any other value is used as is. If no
                            ' row matches, ValorCredito stays 0 and so does the deduction.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                salMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim FactorIMSS As Double
                                FactorIMSS = mTRABAJADOR.SueldoIntegrado / salMin
                                Dim IRows() As DataRow

                                IRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & FactorIMSS & " AND Rango_superior >= " & FactorIMSS)
                                If IRows.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        ValorCredito = IRows(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        ValorCredito = IRows(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        ValorCredito = IRows(0).Item("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If


                            ' Types 1 and 4 treat ValorCredito as a percentage: 20 × (500 × 15) /
                            ' 100 = 1500 for SueldoIntegrado 500 and 15 days.
                            Infonavit.Total = ((ValorCredito * (mTRABAJADOR.SueldoIntegrado * DiasTrab)) / 100)
                            MI = (mTRABAJADOR.SueldoIntegrado * totdias) * (ValorCredito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed amount over the month: 3000 / 30 × 15 =
                            ' 1500.
                            Infonavit.Total = (mTRABAJADOR.ValorCredito / totdias) * DiasTrab
                            MI = mTRABAJADOR.ValorCredito
                            MI = (MI / 30) * totdias

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            salMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 is a multiple of the base spread over Dias_Bim. Base 100,
                            ' ValorCredito 30 and Dias_Bim 60 give 100 per day, so 15 days plus 0
                            ' DAUS give 1500. DAUS is added back here, so recorded absences do not
                            ' lower this type.
                            Infonavit.Total = (((salMin * mTRABAJADOR.ValorCredito * 2) / mPER.Dias_Bim)) * (DiasTrab + mCONCEPTOS("DAUS").Total)
                            MI = salMin * mTRABAJADOR.ValorCredito
                            MI = (MI / 30) * totdias
                        End If

                    End If
                Else
                    Infonavit.Total = 0
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 58. Total starts at 0, and captured input takes Cap1. Otherwise nothing is charged
    ''' unless DVIG is nonzero; then either a fixed CuotaSindicalMonto or 3% of SueldoDiario per day
    ''' applies.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim mTrab As CLS_TRABAJADORc
            Dim mAnu As CLS_COLLECTION_CONCEPTOS

            mAnu = mANUALES
            mCPtos = mCONCEPTOS
            mPer = mPERIODO
            mTrab = mTRABAJADOR

            Dim vUma As Double

            vUma = IIf(mCPtos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasTrabajados As Double

            mCPtos.Item("58").Total = 0

            If mCPtos.Item("58").Capturado = True Then
                mCPtos.Item("58").Total = mCPtos.Item("58").Cap1
            Else

                If mCPtos.Item("DVIG").Total <> 0 Then

                    ' And binds tighter than Or. So the fixed amount applies either to
                    ' CategoriaFactor S with a nonzero amount and a company outside the listed
                    ' keys, or to company 005 with a branch other than 005, whatever the category
                    ' or amount.
                    If mTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTrab.ClaveCompania.Trim <> "001" And mTrab.ClaveCompania.Trim <> "002" And mTrab.ClaveCompania.Trim <> "003" And mTrab.ClaveCompania.Trim <> "004" And mTrab.ClaveCompania.Trim <> "006" And mTrab.ClaveCompania.Trim <> "012" And mTrab.ClaveCompania.Trim <> "009") Or (mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005") Then
                        mCPtos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If mTrab.CategoriaFactor.Trim = "S" Then
                            ' Days = DVIG + DPEND − DAUS. SueldoDiario 400 gives 12 per day, so 14
                            ' days give 168; other categories get nothing.
                            DiasTrabajados = mCPtos.Item("DVIG").Total + mCPtos.Item("DPEND").Total - mCPtos.Item("DAUS").Total
                            mCPtos.Item("58").Total = (mTrab.SueldoDiario * 0.03) * DiasTrabajados
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to companies 009 and 012, with CategoriaFactor S and at least one payroll day.
    ''' Captured input takes Cap1; otherwise the item tops the month up to 69. With 40 already
    ''' accumulated the Total is 29, and at 69 or more Total is left unchanged.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mAnu As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim mTrab As CLS_TRABAJADORc

            mAnu = mANUALES
            mCPtos = mCONCEPTOS
            mPer = mPERIODO
            mTrab = mTRABAJADOR

            If (mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012") Then

                If mTrab.CategoriaFactor.Trim = "S" And mCPtos.Item("DNOM").Total >= 1 Then
                    If mCPtos.Item("58A").Capturado = True Then
                        mCPtos.Item("58A").Total = mCPtos.Item("58A").Cap1
                    Else
                        If mAnu.Item("58A").AcumuladoMensual < 69 Then
                            mCPtos.Item("58A").Total = 69 - mAnu.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as 58A with a monthly target of 5, so 2 already accumulated gives 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mAnu As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim mTrab As CLS_TRABAJADORc

            mAnu = mANUALES
            mCPtos = mCONCEPTOS
            mPer = mPERIODO
            mTrab = mTRABAJADOR

            If (mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012") Then

                If mTrab.CategoriaFactor.Trim = "S" And mCPtos.Item("DNOM").Total >= 1 Then
                    If mCPtos.Item("58B").Capturado = True Then
                        mCPtos.Item("58B").Total = mCPtos.Item("58B").Cap1
                    Else
                        If mAnu.Item("58B").AcumuladoMensual < 5 Then
                            mCPtos.Item("58B").Total = 5 - mAnu.Item("58B").AcumuladoMensual
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66 is charged only when 56 has a nonzero Total, and is set to 0 otherwise. Captured input
    ''' takes the first nonzero Cap, and falls back to Cap1, which is then 0. Otherwise it tops the
    ''' two-month accumulated amount up to PolizaSeguroInfonavit: a policy of 30 with 12 accumulated
    ''' gives 18, and once the policy is reached the Total is 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mPer As CLS_PERIODO
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mAnu As CLS_COLLECTION_CONCEPTOS


            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPto = mCONCEPTOS
            mAnu = mANUALES

            If mCPto.Item("56").Total <> 0 Then
                With mCPto.Item("66")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = .Cap1
                                End If
                            End If
                        End If
                    Else
                        If mAnu.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Total = gPARAMS02.PolizaSeguroInfonavit - mAnu.Item("66").AcumuladoBimestral
                        Else
                            .Total = 0
                        End If
                    End If
                End With
            Else
                mCPto.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 99 is set from Cap1 only when captured; otherwise Total is untouched.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc
            Dim mCPtos As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO

            mCPtos = mCONCEPTOS
            mTrab = mTRABAJADOR
            mPer = mPERIODO

            If mCPtos.Item("99").Capturado = True Then
                mCPtos.Item("99").Total = mCPtos.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes payroll days DNOM. A captured DNOM sets both DNOM and DVIG from Cap1, and a
    ''' captured DVIG is copied. With PagoVigencia SI, DNOM is DiasTrabajados − DVAC + SEPD.
    ''' Otherwise it is DiasTrabajados + SEPD − DVAC − DIASC, floored at 0, less a DAUS rebuilt here
    ''' from eight day counters, and floored again.
    ''' </summary>
    Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCPtos As CLS_COLLECTION_CONCEPTOS

        Dim Pagos As Double = 0
        Dim Ausents As Double = 0
        Dim Vigentes As Double = 0
        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPtos = mCONCEPTOS

            With mCPtos
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    If .Item("DVIG").Capturado = True Then
                        ' A captured DVIG is copied from its Total, so c_DVIG_DiasTrabajadosFIN
                        ' must already have run.
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                            Vigentes = .Item("DNOM").Total
                            ' Pagos and Ausents are still 0 on this path, so only SEPD changes the
                            ' value.
                            .Item("DNOM").Total = Vigentes - (Pagos + Ausents) + .Item("SEPD").Total
                        Else
                            Vigentes = mTrab.DiasTrabajados + .Item("SEPD").Total
                            Pagos = .Item("DVAC").Total + .Item("DIASC").Total
                            Ausents = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DNOM").Total = Vigentes - Pagos
                            If .Item("DNOM").Total < 0 Then
                                .Item("DNOM").Total = 0
                            End If
                            ' Each counter's Cap1 is set to its Total, and DAUS is rebuilt from
                            ' them, replacing the value c_DAUS_DiasDeAusentismos set earlier in
                            ' the driver.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' DiasTrabajados 15, SEPD 2, DVAC 3 and DIASC 0 give 14; DIASF 1 and
                            ' DINCAP 2 make DAUS 3, so DNOM is 11.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If

                End If

                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes worked days DVIG as DiasTrabajados less paid leave (DVAC, DIASC, DPXP, DMAT, DDEF),
    ''' floored at 0; captured input takes Cap1. DiasTrabajados 15 with DVAC 3 and DIASC 1 gives 11.
    ''' </summary>
    Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCPtos As CLS_COLLECTION_CONCEPTOS
        Dim Pagos As Double = 0
        Dim Ausents As Double = 0
        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPtos = mCONCEPTOS

            With mCPtos
                If .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    Pagos = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total
                    Ausents = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DVIG").Total = mTrab.DiasTrabajados - Pagos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia NO, a period Categoria starting with Q, and DIASF,
                        ' DIASO, DIASP, DIASR and DIASS summing to 15 or more, DVIG is set to 15.
                        If Mid(mPer.Categoria, 1, 1) = "Q" And Ausents >= 15 Then
                            .Item("DVIG").Total = 15
                        End If
                    End If


                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            mTrab = mTRABAJADOR
            mCPto = mCONCEPTOS
            mPer = mPERIODO
            Dim AcumulPeriodo As Integer = 0
            Dim TotTrans As Integer = 0
            Dim DtAusent As DataTable
            Dim Ausents As String
            Dim DtRows() As DataRow
            With mCPto
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    Dim FechaIni As Date
                    Dim FechaFin As Date


                    ' TipoCorteIncapacidades A selects the cut-off dates; any other value selects
                    ' the period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaIni = mPer.FechaCorteInicial
                        FechaFin = mPer.FechaCorteFinal
                    Else
                        FechaIni = mPer.FechaInicial
                        FechaFin = mPer.FechaFinal
                    End If

                    ' A last movement inside the window moves the window's start to it, so days
                    ' before it are not counted.
                    If mTrab.FechaUltimoMov >= FechaIni And mTrab.FechaUltimoMov <= FechaFin Then
                        FechaIni = mTrab.FechaUltimoMov
                    End If

                    DtAusent = mTrab.GetAusentismos()
                    ' With no absences table the count stays 0.
                    If Not IsNothing(DtAusent) Then
                        Ausents = "(fecha_ausentismo>=#" & Format$(FechaIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(FechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        DtRows = DtAusent.Select(Ausents)
                        TotTrans = DtRows.Length

                    End If

                    .Item("DINCAP").Total = TotTrans

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity incapacity days DIASM from gdtINCAPACIDADES rows with clasificacion M in
    ''' the window, and only when PagoVigencia is NO; otherwise Total keeps its value.
    ''' ClaveTipoNomina 1 caps the count at 6, so 9 rows give 6.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            mTrab = mTRABAJADOR
            mCPto = mCONCEPTOS
            mPer = mPERIODO
            Dim TotTrans As Integer = 0
            Dim Ausents As String
            Dim DtRows() As DataRow
            With mCPto
                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaIni As Date
                        Dim FechaFin As Date


                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaIni = mPer.FechaCorteInicial
                            FechaFin = mPer.FechaCorteFinal
                        Else
                            FechaIni = mPer.FechaInicial
                            FechaFin = mPer.FechaFinal
                        End If

                        If mTrab.FechaUltimoMov >= FechaIni And mTrab.FechaUltimoMov <= FechaFin Then
                            FechaIni = mTrab.FechaUltimoMov
                        End If

                        Ausents = "(CLAVE_TRABAJADOR='" & mTrab.Clave.Trim & "') and (FECHA>='" & Format$(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format$(FechaFin, "dd/MM/yyyy") & "') and (clasificacion ='M')"
                        DtRows = gdtINCAPACIDADES.Select(Ausents)
                        TotTrans = DtRows.Length
                        If mTrab.ClaveTipoNomina.Trim = "1" And TotTrans > 6 Then
                            TotTrans = 6
                        End If
                        .Item("DIASM").Cap1 = TotTrans
                        .Item("DIASM").Total = TotTrans
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the maternity counter, for rows with clasificacion T, into DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            mTrab = mTRABAJADOR
            mCPto = mCONCEPTOS
            mPer = mPERIODO
            Dim TotTrans As Integer = 0
            Dim Ausents As String
            Dim DtRows() As DataRow
            With mCPto
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaIni As Date
                        Dim FechaFin As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaIni = mPer.FechaCorteInicial
                            FechaFin = mPer.FechaCorteFinal
                        Else
                            FechaIni = mPer.FechaInicial
                            FechaFin = mPer.FechaFinal
                        End If

                        If mTrab.FechaUltimoMov >= FechaIni And mTrab.FechaUltimoMov <= FechaFin Then
                            FechaIni = mTrab.FechaUltimoMov
                        End If

                        Ausents = "(CLAVE_TRABAJADOR='" & mTrab.Clave.Trim & "') and (FECHA>='" & Format$(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format$(FechaFin, "dd/MM/yyyy") & "') and (clasificacion ='T')"
                        DtRows = gdtINCAPACIDADES.Select(Ausents)
                        TotTrans = DtRows.Length
                        If mTrab.ClaveTipoNomina.Trim = "1" And TotTrans > 6 Then
                            TotTrans = 6
                        End If
                        .Item("DIAST").Cap1 = TotTrans
                        .Item("DIAST").Total = TotTrans
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absences DIASF from gdtFALTAS rows of tipo F, only when PagoVigencia is
    ''' NO. Its window follows TipoCorteAusentismo rather than TipoCorteIncapacidades, and
    ''' ClaveTipoNomina 1 caps it at 6.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            mTrab = mTRABAJADOR
            mCPto = mCONCEPTOS
            mPer = mPERIODO
            Dim TotFaltas As Integer = 0
            Dim Ausents As String
            Dim DtRows() As DataRow
            With mCPto
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaIni As Date
                        Dim FechaFin As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaIni = mPer.FechaCorteInicial
                            FechaFin = mPer.FechaCorteFinal
                        Else
                            FechaIni = mPer.FechaInicial
                            FechaFin = mPer.FechaFinal
                        End If

                        If mTrab.FechaUltimoMov >= FechaIni And mTrab.FechaUltimoMov <= FechaFin Then
                            FechaIni = mTrab.FechaUltimoMov
                        End If

                        Ausents = "(cve146='" & mTrab.Clave & "') and (fha194>='" & Format$(FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFin, "dd/MM/yyyy") & "') and (tipo='F')"
                        DtRows = gdtFALTAS.Select(Ausents)
                        TotFaltas = DtRows.Length

                        If mTrab.ClaveTipoNomina.Trim = "1" And TotFaltas > 6 Then
                            TotFaltas = 6
                        End If
                        .Item("DIASF").Cap1 = TotFaltas
                        .Item("DIASF").Total = TotFaltas
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A second way to compute DVIG. A nonzero or captured Cap1 is taken as is. Otherwise DVIG is
    ''' DiasTrabajados − DVAC. The exception needs PagoConfianza on, a worker type other than SA, an
    ''' IsMesFin period of 15 or more days and more than 15 days worked; then DVIG is 15 − DVAC.
    ''' DiasTrabajados 16 with DVAC 2 gives 13; the result is floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCPtos As CLS_COLLECTION_CONCEPTOS
        Dim TotFaltas As Integer = 0

        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCPtos = mCONCEPTOS

            With mCPtos
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If mTrab.TipoTrabajador.Trim <> "SA" And mPer.IsMesFin = True Then
                            If mPer.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE inside the cut-off window into DAUS and
    ''' subtracts them from DVIG, floored at 0. Each call subtracts again, so it must run once,
    ''' after DVIG is set.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mCPto As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim dtTmp As DataTable
            Dim Ausents As String
            Dim DRows() As DataRow
            mTrab = mTRABAJADOR
            mCPto = mCONCEPTOS
            mPer = mPERIODO


            Dim FechaM1 As Date
            Dim FechaM2 As Date
            Dim MesAtrs As Integer = CInt(mPer.FechaCorteFinal.Month.ToString) - 1
            Dim AñoAtrs As Integer = mPer.FechaCorteFinal.Year.ToString

            If MesAtrs <= 0 Then
                MesAtrs = 12
                AñoAtrs = AñoAtrs - 1
            End If
            FechaM1 = "23/" & MesAtrs & "/" & AñoAtrs
            FechaM2 = "22/" & mPer.FechaCorteFinal.Month.ToString & "/" & mPer.FechaCorteFinal.Year.ToString

            dtTmp = mTrab.GetAusentismos()
            Dim total As Integer = 0

            If Not IsNothing(dtTmp) Then
                ' The window is the period's cut-off dates, with no FechaUltimoMov adjustment such
                ' as the other counters make.
                Ausents = "(fecha_ausentismo>=#" & Format$(mPer.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(mPer.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                DRows = dtTmp.Select(Ausents)
                total = DRows.Length
            End If
            mCPto.Item("DAUS").Total = 0
            mCPto.Item("DAUS").Total = total

            mCPto.Item("DVIG").Total = mCPto.Item("DVIG").Total - mCPto.Item("DAUS").Total

            If mCPto.Item("DVIG").Total < 0 Then
                mCPto.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds net pay TOTA = PERC − DEDU to whole units and books the dropped part in REDO, which
    ''' is added to DEDU so that PERC − DEDU equals TOTA again. PERC 10000.40 and DEDU 2000 give
    ''' TOTA 8000, REDO 0.40 and DEDU 2000.40. A net of 8000.60 gives 8001 and REDO −0.40.
    ''' Math.Round rounds half to even, so 8000.5 gives 8000.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - (.Item("DEDU").Total)
                Dim RoundedTotal As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Diff As Double = .Item("TOTA").Total - RoundedTotal
                Diff = Math.Round(Diff, 2)

                .Item("REDO").Total = Diff
                .Item("TOTA").Total = RoundedTotal

                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates the indemnity exemptions to EXENTOS_INDEMNIZACION_G_; the driver calls this once
    ''' items 32, 32A, 32B and 33 hold their totals.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement in a fixed order over one concept collection. Day counters come
    ''' first because DVIG, DNOM and the earnings read them. Earnings follow, then the earnings,
    ''' exempt and taxable totals, then tax and deductions, provisions and final totals. Each step
    ''' relies on the values left by the steps before it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' Absence and incapacity counters run before DAUS, DVIG and DNOM, which subtract them.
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

            ' DVAC must be known before DVIG and DNOM, since both subtract it.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SEPD is computed only for SEMANAL periods, and DNOM above has already read whatever
            ' SEPD held at that point.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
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

            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Proceso de compensaciones 
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_10B_HorasDobles_SemanaAnterior_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_11B_HorasTriples_SemanaAnterior_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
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

            ' 20A must run before 21, because it sets DVAC and seeds item 21's Cap1.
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

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Earnings totals are taken here, after every earning item, and again near the end
            ' after the deductions and provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' Tax is computed after the totals above and before the deductions that follow.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 56 is computed only with a positive DVIG. Item 66, which is also gated on DVIG,
            ' charges only when 56 has a Total.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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

            ' PERC is taken again so the final DEDU and CHEQ steps see earnings as they stand
            ' after every step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            ' An exception that reaches this handler skips every later step, and the collection
            ' keeps whatever was set before it.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
