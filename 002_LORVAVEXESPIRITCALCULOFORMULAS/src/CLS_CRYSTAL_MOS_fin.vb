' Computes the concepts of a worker's final payroll on leaving (FechaBaja): proportional vacation
' and year-end bonus, indemnities, overtime and premiums, income tax, deductions and net pay.
' Every method works on one shared CLS_COLLECTION_CONCEPTOS keyed by concept codes. Each method
' sets an entry's Total, Exento and Gravado, adds taxed shares to PGR1, PGR2 or PGR3, and adds
' exempt shares to EXEN. An entry flagged Capturado, or carrying nonzero Cap1–Cap3 values,
' generally replaces the computed figure. ProcesarCalculoFiniquito calls the steps in a fixed
' order, because later steps read Totals and day counts written by earlier ones. Each method
' catches its own errors, shows them in a message box and returns, leaving the collection partly
' updated.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.PERSONAL
Imports LORVAVEX.ESPIRIT.CALCULO.ESTRUCTURAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Math
Imports System.Int32

''' <summary>
''' No Function in this class assigns a return value, so callers ignore what they return and rely
''' only on the changes made to the collections passed in. Passing the same collection object to
''' every step is what lets one step's Totals feed the next.
''' </summary>
Public Class CLS_CRYSTAL_MOS_fin
    Inherits CLS_CRYSTAL_MOS
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
    Private OPERACION As String
    '==============================================================================================================
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices overtime in three tiers from entered hours or amounts, splits each tier into
        ' exempt and taxed parts, adds the taxed parts to PGR1 and adds the exempt ones to EXEN.
        ' Only 10, 11 and EX10 are zeroed on entry. EX17 and EX18 keep whatever they held unless
        ' their own tier runs, and the 17 and 18 tiers read EX10 (and EX17) so that all three draw
        ' on one cap.
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim XPERIODO As CLS_PERIODO = mPERIODO
            XCONCEPTOS.Item("10").Total = 0
            XCONCEPTOS.Item("11").Total = 0
            XCONCEPTOS.Item("EX10").Total = 0
            ' The cap multiplier depends on the hours in concept 10's Cap1: fewer than 9 gives 1,
            ' otherwise 2. With Cap1 = 6 the shared exempt cap is five daily minimums; with Cap1 =
            ' 12 it is ten. Both IIf arms are constants, so evaluating both is harmless here.
            Dim XFACTOR10 As Integer = IIf(XCONCEPTOS.Item("10").Cap1 < 9, 1, 2)
            If XCONCEPTOS.Item("10").Capturado Then
                Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                ' The cap is the GetSalarioMinimo_ amount times 5 times XFACTOR10; with 250 and
                ' factor 1 it is 1250. It is recomputed the same way in the 17 and 18 tiers, so
                ' those tiers see the same cap even when tier 10 is not captured.
                Dim XTOPEHEX As Double = XSALMINDIA * 5 * XFACTOR10
                '==========================================================================================
                '== PRIMERA HORA
                '==========================================================================================
                If XCONCEPTOS.Item("10").Cap1 <> 0 Then  '== SI EN LAS HORAS DIARIAS HAY CANTIDAD
                    ' Hours are paid at twice an hourly rate taken as SueldoDiario / 8. For
                    ' SueldoDiario 400 and Cap1 = 3 hours: 400 / 8 = 50, × 2 = 100, × 3 = 300.
                    ' When no hours are entered, Cap2 is taken as a ready amount.
                    XCONCEPTOS.Item("10").Total = XTRABAJADOR.SueldoDiario / 8 * 2 * XCONCEPTOS.Item("10").Cap1
                ELSE
                    XCONCEPTOS.Item("10").Total = XCONCEPTOS.Item("10").Cap2
                END If
                ' A worker whose SueldoDiario does not exceed the minimum gets the whole tier
                ' exempt, and nothing is added to PGR1 in that case.
                If XTRABAJADOR.SueldoDiario <= XSALMINDIA Then
                    XCONCEPTOS.Item("EX10").Total = XCONCEPTOS.Item("10").Total
                    XCONCEPTOS.Item("10").Exento = XCONCEPTOS.Item("10").Total
                    XCONCEPTOS.Item("10").Gravado = XCONCEPTOS.Item("10").Total - XCONCEPTOS.Item("10").Exento
                Else
                    ' Otherwise half the pay is exempt as long as that half fits under the cap.
                    ' With cap 1250, a Total of 300 gives half 150 ≤ 1250, so Exento is 150,
                    ' Gravado is 150 and PGR1 grows by 150. A Total of 3000 gives half 1500 >
                    ' 1250, so Exento is 1250 and PGR1 grows by 1750.
                    If XCONCEPTOS.Item("10").Total / 2 <= XTOPEHEX Then
                        XCONCEPTOS.Item("EX10").Total = XCONCEPTOS.Item("10").Total / 2
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("10").Total / 2
                        XCONCEPTOS.Item("10").Exento = XCONCEPTOS.Item("10").Total / 2
                        XCONCEPTOS.Item("10").Gravado = XCONCEPTOS.Item("10").Total - XCONCEPTOS.Item("10").Exento
                    Else
                        XCONCEPTOS.Item("EX10").Total = XTOPEHEX
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("10").Total - XTOPEHEX
                        XCONCEPTOS.Item("10").Exento = XTOPEHEX
                        XCONCEPTOS.Item("10").Gravado = XCONCEPTOS.Item("10").Total - XCONCEPTOS.Item("10").Exento
                    End If
                End If
            End If
            '==========================================================================================
            '== SEGUNDA HORA
            '==========================================================================================
            If XCONCEPTOS.Item("11").Capturado Then
                ' Tier 11 is paid at three times the hourly rate (SueldoDiario / 8 × 3 × Cap1)
                ' with no exemption, so its whole Total goes to PGR1. Unlike tier 10 it has no
                ' Cap2 fallback, and Cap1 = 0 yields a zero Total.
                XCONCEPTOS.Item("11").Total = XTRABAJADOR.SueldoDiario / 8 * 3 * XCONCEPTOS.Item("11").Cap1
                XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("11").Total
                XCONCEPTOS.Item("11").Exento = 0
                XCONCEPTOS.Item("11").Gravado = XCONCEPTOS.Item("11").Total - XCONCEPTOS.Item("11").Exento
            End If
            '==========================================================================================
            '== HORAS DOBLES
            '==========================================================================================
            If XCONCEPTOS.Item("17").Capturado Then
                Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                Dim XTOPEHEX As Double = XSALMINDIA * 5 * XFACTOR10
                If XCONCEPTOS.Item("17").Cap1 <> 0 Then  '== SI EN LAS HORAS DIARIAS HAY CANTIDAD
                    ' Unlike tier 10, Cap1 here multiplies the full SueldoDiario, not an hourly
                    ' rate: 400 × 2 × 3 = 2400.
                    XCONCEPTOS.Item("17").Total = XTRABAJADOR.SueldoDiario * 2 * XCONCEPTOS.Item("17").Cap1
                ELSE
                    XCONCEPTOS.Item("17").Total = XCONCEPTOS.Item("17").Cap2
                END If
                If XTRABAJADOR.SueldoDiario <= XSALMINDIA Then
                    XCONCEPTOS.Item("EX17").Total = XCONCEPTOS.Item("17").Total
                    XCONCEPTOS.Item("17").Exento = XCONCEPTOS.Item("17").Total
                    XCONCEPTOS.Item("17").Gravado = XCONCEPTOS.Item("17").Total - XCONCEPTOS.Item("17").Exento
                Else
                    ' Tier 17 shares the cap with tier 10: its half is exempt only while that half
                    ' plus EX10 stays within XTOPEHEX; otherwise it gets only what tier 10 left.
                    ' With cap 1250 and EX10 150, a Total of 2400 gives 1200 + 150 = 1350 > 1250,
                    ' so EX17 = 1100 and PGR1 grows by 1300.
                    If XCONCEPTOS.Item("17").Total / 2 + XCONCEPTOS.Item("EX10").Total <= XTOPEHEX Then
                        XCONCEPTOS.Item("EX17").Total = XCONCEPTOS.Item("17").Total / 2
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("17").Total / 2
                        XCONCEPTOS.Item("17").Exento = XCONCEPTOS.Item("17").Total / 2
                        XCONCEPTOS.Item("17").Gravado = XCONCEPTOS.Item("17").Total - XCONCEPTOS.Item("17").Exento
                    Else
                        XCONCEPTOS.Item("EX17").Total = XTOPEHEX - XCONCEPTOS.Item("EX10").Total
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("17").Total - XCONCEPTOS.Item("EX17").Total
                        XCONCEPTOS.Item("17").Exento = XTOPEHEX - XCONCEPTOS.Item("EX10").Total
                        XCONCEPTOS.Item("17").Gravado = XCONCEPTOS.Item("17").Total - XCONCEPTOS.Item("17").Exento
                    End If
                End If
            End If
            '==========================================================================================
            '== HORAS TRIPLES
            '==========================================================================================
            If XCONCEPTOS.Item("18").Capturado Then
                Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                Dim XTOPEHEX As Double = XSALMINDIA * 5 * XFACTOR10
                If XCONCEPTOS.Item("18").Cap1 <> 0 Then  '== SI EN LAS HORAS DIARIAS HAY CANTIDAD
                    ' Tier 18 is priced with the same formula as tier 17, Cap1 times twice the
                    ' full SueldoDiario, with Cap2 as the amount fallback.
                    XCONCEPTOS.Item("18").Total = XTRABAJADOR.SueldoDiario * 2 * XCONCEPTOS.Item("18").Cap1
                ELSE
                    XCONCEPTOS.Item("18").Total = XCONCEPTOS.Item("18").Cap2
                END If
                If XTRABAJADOR.SueldoDiario <= XSALMINDIA Then
                    XCONCEPTOS.Item("EX18").Total = XCONCEPTOS.Item("18").Total
                    XCONCEPTOS.Item("18").Exento = XCONCEPTOS.Item("18").Total
                    XCONCEPTOS.Item("18").Gravado = XCONCEPTOS.Item("18").Total - XCONCEPTOS.Item("18").Exento
                Else
                    ' The remaining cap is now reduced by both EX10 and EX17, so the three
                    ' exemptions are drawn from a single XTOPEHEX. The order 10, 17, 18 decides
                    ' which tier uses up the cap first.
                    If XCONCEPTOS.Item("18").Total / 2 + XCONCEPTOS.Item("EX10").Total + XCONCEPTOS.Item("EX17").Total <= XTOPEHEX Then
                        XCONCEPTOS.Item("EX18").Total = XCONCEPTOS.Item("18").Total / 2
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("18").Total / 2
                        XCONCEPTOS.Item("18").Exento = XCONCEPTOS.Item("18").Total / 2
                        XCONCEPTOS.Item("18").Gravado = XCONCEPTOS.Item("18").Total - XCONCEPTOS.Item("18").Exento
                    Else
                        XCONCEPTOS.Item("EX18").Total = XTOPEHEX - XCONCEPTOS.Item("EX10").Total - XCONCEPTOS.Item("EX17").Total
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("18").Total - XCONCEPTOS.Item("EX18").Total
                        XCONCEPTOS.Item("18").Exento = XTOPEHEX - XCONCEPTOS.Item("EX10").Total - XCONCEPTOS.Item("EX17").Total
                        XCONCEPTOS.Item("18").Gravado = XCONCEPTOS.Item("18").Total - XCONCEPTOS.Item("18").Exento
                    End If
                End If
            End If
            ' EXEN is added to, not reset, so it accumulates the exemptions of every method that
            ' feeds it during one run. Calling this method twice would count the overtime
            ' exemptions twice.
            XCONCEPTOS.Item("EXEN").Total += XCONCEPTOS.Item("EX10").Total
            XCONCEPTOS.Item("EXEN").Total += XCONCEPTOS.Item("EX17").Total
            XCONCEPTOS.Item("EXEN").Total += XCONCEPTOS.Item("EX18").Total
            '==========================================================================================
        Catch ex As Exception
            ' On any error the message is shown and the method returns normally, leaving the
            ' concepts partly updated; ProcesarCalculoFiniquito then goes on to its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    '==============================================================================================================
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the premium for concept 19 from one of three captured inputs, checked in the
        ' order Cap3, Cap2, Cap1. It then exempts up to one GetSalarioMinimo_ amount per counted
        ' day, sends the rest to PGR1 and adds the exemption to EXEN.
        Try
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim XPERIODO As CLS_PERIODO = mPERIODO
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XDVIGENTE As Double = XCONCEPTOS.Item("DVIG").Total - XCONCEPTOS.Item("DAUS").Total
            ' The block runs if any capture field is nonzero or the entry is flagged Capturado.
            ' When the entry is flagged with all three fields zero, no branch below sets Total,
            ' and only the EX19 addition at the end takes place.
            If XCONCEPTOS.Item("19").Cap1 <> 0 Or _
                XCONCEPTOS.Item("19").Cap2 <> 0 Or _
                XCONCEPTOS.Item("19").Cap3 <> 0 Or _
                XCONCEPTOS.Item("19").Capturado Then
                ' Cap3 is a ready amount, but the exempt limit still uses Cap2 as its count, so
                ' with Cap2 = 0 the limit is zero and the whole amount becomes taxable.
                If XCONCEPTOS.Item("19").Cap3 <> 0 Then
                    XCONCEPTOS.Item("19").Total = XCONCEPTOS.Item("19").Cap3
                    Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                    ' Example: a minimum of 250 and Cap2 = 2 give a limit of 500. A Total of 700
                    ' exempts 500 and adds 200 to PGR1, while a Total of 400 is fully exempt.
                    If XCONCEPTOS.Item("19").Total > XSALMINDIA * XCONCEPTOS.Item("19").Cap2 Then
                        XCONCEPTOS.Item("EX19").Total = XSALMINDIA * XCONCEPTOS.Item("19").Cap2
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("19").Total - (XSALMINDIA * XCONCEPTOS.Item("19").Cap2)
                        XCONCEPTOS.Item("19").Exento = XSALMINDIA * XCONCEPTOS.Item("19").Cap2
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    Else
                        XCONCEPTOS.Item("EX19").Total = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Exento = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    End If
                ElseIf XCONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' Here Cap2 is the count: Total = Cap2 × SueldoDiario ×
                    ' gPARAMS02.PrimaDominical. With 2, SueldoDiario 400 and a factor of 0.25,
                    ' Total is 200, below a 500 limit, so all of it is exempt.
                    XCONCEPTOS.Item("19").Total = XCONCEPTOS.Item("19").Cap2 * XTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                    If XCONCEPTOS.Item("19").Total > XSALMINDIA * XCONCEPTOS.Item("19").Cap2 Then
                        XCONCEPTOS.Item("EX19").Total = XSALMINDIA * XCONCEPTOS.Item("19").Cap2
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("19").Total - (XSALMINDIA * XCONCEPTOS.Item("19").Cap2)
                        XCONCEPTOS.Item("19").Exento = XSALMINDIA * XCONCEPTOS.Item("19").Cap2
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    Else
                        XCONCEPTOS.Item("EX19").Total = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Exento = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    End If
                ElseIf XCONCEPTOS.Item("19").Cap1 <> 0 Then
                    ' Before paying from Cap1, the worker is excluded when its type, department or
                    ' position key is found anywhere inside the matching parameter string (InStr
                    ' is a substring search), or when either rest day is DOMINGO. Exit Function
                    ' here also skips the EXEN addition at the end.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, XTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, XTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, XTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function
                    If (XTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (XTRABAJADOR.Descanso2.Trim = "DOMINGO") Then Exit Function
                    XCONCEPTOS.Item("19").Total = XCONCEPTOS.Item("19").Cap1 * XTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim XSALMINDIA As Double = GetSalarioMinimo_(XTRABAJADOR, XPERIODO)
                    If XCONCEPTOS.Item("19").Total > XSALMINDIA * XCONCEPTOS.Item("19").Cap1 Then
                        XCONCEPTOS.Item("EX19").Total = XSALMINDIA * XCONCEPTOS.Item("19").Cap1
                        XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("19").Total - (XSALMINDIA * XCONCEPTOS.Item("19").Cap1)
                        XCONCEPTOS.Item("19").Exento = XSALMINDIA * XCONCEPTOS.Item("19").Cap1
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    Else
                        XCONCEPTOS.Item("EX19").Total = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Exento = XCONCEPTOS.Item("19").Total
                        XCONCEPTOS.Item("19").Gravado = XCONCEPTOS.Item("19").Total - XCONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
            ' Runs on every path that reaches it, adding whatever EX19 holds whether or not this
            ' call set it.
            XCONCEPTOS.Item("EXEN").Total += XCONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A) by one of three paths: a captured value, accrual
    ''' since the last anniversary for settlement keys other than F09, or a day count looked up by
    ''' years of service for F09. Afterwards it records the days in DVAC and seeds concept 21's Cap1
    ''' with the same days. p_21_PRIMA_VACACIONAL_FIN_ then treats those days as a captured value,
    ''' which is why this method must run first.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If XCONCEPTOS.Item("20A").Capturado Then
                If XCONCEPTOS.Item("20A").Cap1 <> 0 Then  '== SI HAY DIAS 
                    ' Cap1 is a number of days paid at SueldoDiario; when it is zero, Cap2 is
                    ' taken as an amount. The whole amount goes to PGR1 with no exemption.
                    XCONCEPTOS.Item("20A").Total = XCONCEPTOS.Item("20A").Cap1 * XTRABAJADOR.SueldoDiario
                Else
                    XCONCEPTOS.Item("20A").Total = XCONCEPTOS.Item("20A").Cap2
                End If
                XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("20A").Total
                XCONCEPTOS.Item("20A").Exento = 0
                XCONCEPTOS.Item("20A").Gravado = XCONCEPTOS.Item("20A").Total - XCONCEPTOS.Item("20A").Exento
                '==========================================================================================
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                '==========================================================================================
                Dim XXVAC As Double = 0.0
                Dim XDIAS As Integer
                Dim XINCREMENTO As Double
                Dim XVAC As Double
                Dim XCANTDAC20A As Double
                Dim VXANIVERSARIO As Date
                ' Accrual starts at the anniversary returned by fnUltimoAniversario; if the
                ' leaving date falls before it, the start is moved back one year.
                VXANIVERSARIO = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < VXANIVERSARIO Then VXANIVERSARIO = DateAdd(DateInterval.Year, -1, VXANIVERSARIO)
                ' The +1 counts both ends, so leaving on the anniversary day itself yields 1 day.
                ' The week arguments passed to DateDiff have no effect on a day interval.
                XDIAS = DateDiff(DateInterval.Day, VXANIVERSARIO, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
                ' Accrual is linear at PrestacionVacaciones / 365 days per calendar day. With 12
                ' days a year and 146 days counted, 12 / 365 × 146 = 4.8 days; at SueldoDiario 400
                ' that is 1920.
                XINCREMENTO = XTRABAJADOR.PrestacionVacaciones / 365
                XVAC = XXVAC
                XVAC += XINCREMENTO * XDIAS
                XCANTDAC20A = XVAC * XTRABAJADOR.SueldoDiario
                Dim XPVAC As Double = (XCANTDAC20A + XCONCEPTOS.Item("20A").Total) * (XTRABAJADOR.PrestacionPrimaVacacional / 100)
                XCONCEPTOS.Item("20A").Cap1 = XVAC
                XCONCEPTOS.Item("20A").Total = XCANTDAC20A
                XCONCEPTOS.Item("PGR1").Total += XCANTDAC20A
                XCONCEPTOS.Item("20A").Exento = 0
                XCONCEPTOS.Item("20A").Gravado = XCONCEPTOS.Item("20A").Total - XCONCEPTOS.Item("20A").Exento
                ' Clearing 21's Cap1 and flag lets the block at the end copy the newly computed
                ' days into it.
                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False
                '==========================================================================================
            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                '==========================================================================================
                Dim XDIAS As Integer
                Dim XXVAC As Double
                XDIAS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
                ' XDIAS is an Integer, so dividing by 365 rounds on assignment (548 days → 1.5014
                ' → 2). The Truncate then works on a whole number, and a result at or below zero
                ' becomes 1 year.
                XDIAS = XDIAS / 365
                XDIAS = System.Convert.ToInt32(System.Decimal.Truncate(XDIAS))
                XDIAS = IIf(XDIAS <= 0, 1, XDIAS)
                XXVAC = 0
                ' FactoresDiferentes returns a table for the company and the year count. The first
                ' row's VACACIONES_DIF is used as the day count, and a DBNull value or a Nothing
                ' table leaves it at 0. This branch adds nothing to PGR1.
                Dim XTPDA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", XDIAS)
                If Not XTPDA Is Nothing Then
                    With XTPDA.Rows(0)
                        XXVAC = IIf(Not IsDBNull(.Item("VACACIONES_DIF")), .Item("VACACIONES_DIF"), 0)
                    End With
                End If
                XCONCEPTOS.Item("20A").Cap1 = XXVAC
                XCONCEPTOS.Item("20A").Total = XXVAC * XTRABAJADOR.SueldoDiario
                XCONCEPTOS.Item("20A").Exento = 0
                XCONCEPTOS.Item("20A").Gravado = XCONCEPTOS.Item("20A").Total - XCONCEPTOS.Item("20A").Exento
                '==========================================================================================
            End If
            ' DVAC receives the vacation days from whichever branch ran; for a captured amount
            ' that is Cap1, which may be zero.
            mCONCEPTOS.Item("DVAC").Total = XCONCEPTOS.Item("20A").Cap1
            ' Concept 21 is seeded only when it has neither a Cap3 amount nor the Capturado flag,
            ' and the inner test also requires its Cap1 to be zero. After seeding, 21 is marked
            ' Capturado, which steers p_21_PRIMA_VACACIONAL_FIN_ to its captured path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = XCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches the vacation premium: a set Capturado flag or a nonzero Cap3 selects
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_, and anything else selects
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion usually marks 21 as captured
    ''' with the vacation days in Cap1, so in a full run the captured routine is the common path.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim XPERIODO As CLS_PERIODO = mPERIODO
            Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If XCONCEPTOS.Item("21").Capturado Or XCONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(XTRABAJADOR, XPERIODO, XCONCEPTOS, XANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(XTRABAJADOR, XPERIODO, XCONCEPTOS, XANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27 takes Cap1 only when flagged; otherwise it uses whatever Total it already holds.
    ''' Either way the full amount is added to PGR1 and counted as taxed, so a second call would add
    ''' it again.
    ''' </summary>
    Function p_27_AYUDA_RENTA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim XPERIODO As CLS_PERIODO = mPERIODO
                Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("27").Capturado Then .Item("27").Total = .Item("27").Cap1
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
              End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus (30) in one of three ways: from a captured amount,
    ''' from days accrued this calendar year less unpaid absences, or, for F09, from a day count
    ''' looked up by years of service. It then exempts up to 30 GetSalarioMinimo_ amounts less the
    ''' year's already exempt EX30, and sends the rest to PGR2.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim XPERIODO As CLS_PERIODO = mPERIODO
            If XCONCEPTOS.Item("30").Capturado Then
                ' A captured entry takes Cap1, else Cap2, as a ready amount (not days); with both
                ' zero the Total is 0.
                If XCONCEPTOS.Item("30").Cap1 <> 0 Then
                    XCONCEPTOS.Item("30").Total = XCONCEPTOS.Item("30").Cap1
                ElseIf XCONCEPTOS.Item("30").Cap2 <> 0 Then
                    XCONCEPTOS.Item("30").Total = XCONCEPTOS.Item("30").Cap2
                Else
                    XCONCEPTOS.Item("30").Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                '== FINIQUITO NORMAL CALCULA PESO A PESO LOS DIAS
                Dim xFechaAgui As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                ' Anyone hired in the leaving year accrues from the hire date instead.
                If mFINIQUITO.FechaIngreso >= xFechaAgui Then xFechaAgui = mFINIQUITO.FechaIngreso
                Dim xdtAUSENTISMOS As DataTable = XTRABAJADOR.GetAusentismos()
                Dim XFILTRO As String
                Dim xDiasSinGoce As Integer
                If Not xdtAUSENTISMOS Is Nothing Then
                    ' Unpaid days are the absence rows of types F, P, X and S dated from the
                    ' accrual start through FechaBaja, and each matching row counts as one day.
                    ' DataTable.Select needs month/day/year literals between # signs, hence the
                    ' MM/dd/yyyy format. When GetAusentismos returns Nothing, xDiasSinGoce stays
                    ' 0.
                    XFILTRO = "(fecha_ausentismo>=#" + Format(xFechaAgui, "MM/dd/yyyy") + "#) AND " + _
                              "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " + _
                              "(tipo_ausentismo IN ('F','P','X','S'))"
                    Dim xdrAUSENTISMOS() As DataRow
                    xdrAUSENTISMOS = xdtAUSENTISMOS.Select(XFILTRO)
                    xDiasSinGoce = xdrAUSENTISMOS.Length
                End If
                Dim XDIAS As Integer
                ' Example: a start of Jan 1 and a FechaBaja of Mar 31 give DateDiff 89. With 2
                ' unpaid days that becomes 87, and the +1 for an inclusive count gives 88. A
                ' FechaBaja before the start yields 0 days.
                XDIAS = DateDiff(DateInterval.Day, xFechaAgui, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                XDIAS = XDIAS - xDiasSinGoce
                If mFINIQUITO.FechaBaja >= xFechaAgui Then
                    XDIAS += 1
                Else
                    XDIAS = 0
                End If
                ' With PrestacionAguinaldo 15, 88 days accrue 15 / 365 × 88 ≈ 3.62 days, which are
                ' stored in Cap1; at SueldoDiario 400 the Total is about 1446.58.
                Dim XINCREMENTO As Double = XTRABAJADOR.PrestacionAguinaldo / 365
                Dim XDIAS20A As Integer = XDIAS
                Dim XCANTD20A As Double = XINCREMENTO * XDIAS20A * XTRABAJADOR.SueldoDiario
                XCONCEPTOS.Item("30").Cap1 = XINCREMENTO * XDIAS20A
                XCONCEPTOS.Item("30").Total = XCANTD20A
            Else
                Dim XANIOS As Integer
                Dim XDIAS As Integer
                ' This branch is reached only for F09, so this test always holds. The year count
                ' is worked out as in p_20A_VacacionesProporcion, including rounding on Integer
                ' assignment and a minimum of 1.
                If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    XANIOS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
                    '== CONVIERTO LOS DIAS A AÑOS
                    XANIOS = XANIOS / 365
                    XANIOS = System.Convert.ToInt32(System.Decimal.Truncate(XANIOS))
                    XANIOS = IIf(XANIOS <= 0, 1, XANIOS)
                    XDIAS = 0
                    Dim XTPDA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", XANIOS)
                    If Not XTPDA Is Nothing Then
                        With XTPDA.Rows(0)
                            ' AGUINALDO_DIF from the first row is the day count; it is stored in
                            ' an Integer, so a fractional factor is rounded to whole days.
                            XDIAS = IIf(Not IsDBNull(.Item("AGUINALDO_DIF")), .Item("AGUINALDO_DIF"), 0)
                        End With
                    End If
                    XCONCEPTOS.Item("30").Cap1 = XDIAS
                    XCONCEPTOS.Item("30").Total = XDIAS * XTRABAJADOR.SueldoDiario
                End If
            End If
            ' Example: a minimum of 250 gives 7500. With 2000 already exempt this year the limit
            ' is 5500, so a Total of 6000 exempts 5500 and adds 500 to PGR2. A negative limit is
            ' floored at 0, which makes the whole bonus taxable.
            Dim XEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            XEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            XEXENTO = IIf(XEXENTO < 0, 0, XEXENTO)
            If XCONCEPTOS.Item("30").Total > XEXENTO Then
                XCONCEPTOS.Item("EX30").Total = XEXENTO
                XCONCEPTOS.Item("PGR2").Total += XCONCEPTOS.Item("30").Total - XCONCEPTOS.Item("EX30").Total
                XCONCEPTOS.Item("30").Exento = XEXENTO
                XCONCEPTOS.Item("30").Gravado = XCONCEPTOS.Item("30").Total - XCONCEPTOS.Item("30").Exento
            Else
                ' Within the limit the whole bonus is exempt and PGR2 grows by zero.
                XCONCEPTOS.Item("EX30").Total = XCONCEPTOS.Item("30").Total
                XCONCEPTOS.Item("PGR2").Total += XCONCEPTOS.Item("30").Total - XCONCEPTOS.Item("EX30").Total
                XCONCEPTOS.Item("30").Exento = XCONCEPTOS.Item("30").Total
                XCONCEPTOS.Item("30").Gravado = XCONCEPTOS.Item("30").Total - XCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the indemnity amount (32) and its Cap1 day figure but leaves Exento, Gravado and the
    ''' PGR totals alone; c_EXENTOS_INDEMNIZACION_ later splits 32 into exempt and taxed parts. F05
    ''' settlements skip the captured path and price the finiquito's day figures with Cap3 instead
    ''' of SueldoDiario.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim XINDEMNIZACION As CLS_CONCEPTO
        Try
            XINDEMNIZACION = mCONCEPTOS.Item("32")
            If XINDEMNIZACION.Capturado And _
                mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Captured values are tried in order: Cap1 as days at SueldoDiario, then Cap2 and
                ' Cap3 as amounts.
                If XINDEMNIZACION.Cap1 <> 0 Then
                    XINDEMNIZACION.Total = XINDEMNIZACION.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf XINDEMNIZACION.Cap2 <> 0 Then
                    XINDEMNIZACION.Total = XINDEMNIZACION.Cap2
                ElseIf XINDEMNIZACION.Cap3 <> 0 Then
                    XINDEMNIZACION.Total = XINDEMNIZACION.Cap3
                Else
                    XINDEMNIZACION.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                'VER PARAMETRIZAR EL CONCEPTO EN CAMPO YA QUE SE CAMBIO A TOTAL EL BASE DE CALCULO
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                    XINDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' For F05 the same order applies, but Cap3 supplies the daily rate, so it has to
                ' be entered. Example: AntiguedadDias 100 with Cap3 300 gives Total 30000 and Cap1
                ' 100.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / XINDEMNIZACION.Cap3
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadMeses * 30 * XINDEMNIZACION.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                    XINDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * XINDEMNIZACION.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    XINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                    XINDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * XINDEMNIZACION.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 32A indemnity as days and an amount, and adds the full Total to PGR3 with
    ''' Exento 0. c_EXENTOS_INDEMNIZACION_, which runs after p_33_PRIMA_ANTIGUEDAD_, later replaces
    ''' Exento and Gravado for 32A, while PGR3 keeps what was added here.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'Antigua regla : Contador esta de acuerdo que se le dé 20 dias por año de antigüedad y se le pueden dar 20 + 90 dias
            With mCONCEPTOS
                Dim XSALMIN As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' A captured entry uses Cap1 or Cap2 as a ready amount.
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim xValorKnt As Double = mFINIQUITO.AntiguedadDias
                        xValorKnt = xValorKnt / 365
                        ' For F03, and again whenever Antiguedad is at least 15, the years come
                        ' from AntiguedadDias / 365. A fraction of 0.49 or more rounds up, and
                        ' anything less keeps the unrounded fraction: 1642 days → 4.4986 → 5,
                        ' while 1500 days → 4.1096 stays as it is. Both blocks use the same
                        ' formula, so an F03 worker with 15 or more years gets the same result
                        ' twice.
                        If xValorKnt - System.Decimal.Truncate(xValorKnt) >= 0.49 Then
                            xValorKnt = System.Decimal.Truncate(xValorKnt) + 1
                        Else
                            xValorKnt = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 is that year figure times Antiguedad × 365, and Total is Cap1 at
                        ' SueldoDiario. When neither condition holds and nothing is captured,
                        ' Total keeps its earlier value, which is still added to PGR3 below.
                        mCONCEPTOS.Item("32A").Cap1 = xValorKnt * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dim xValorKnt As Double = mFINIQUITO.AntiguedadDias
                        xValorKnt = xValorKnt / 365
                        If xValorKnt - System.Decimal.Truncate(xValorKnt) >= 0.49 Then
                            xValorKnt = System.Decimal.Truncate(xValorKnt) + 1
                        Else
                            xValorKnt = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = xValorKnt * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If
                End If

                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B takes Cap1, else Cap2, else 0 when captured; otherwise its existing Total
    ''' stands. The full Total is added to PGR2 as taxed.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
                '==========================================================================================
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33) with the daily base capped at twice
    ''' gPARAMS02.SalarioMinimoZona. Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_, and no
    ''' PGR total is touched here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim XSZ As Double = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a SalarioMinimoZona of 250 caps the base at 500. A SueldoDiario of
                    ' 600 uses 500, so Cap1 = 12 gives 6000, while a SueldoDiario of 450 gives
                    ' 5400.
                    If mTRABAJADOR.SueldoDiario > XSZ * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (XSZ * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' The premium is calculated only for F03 or when the worker's Antiguedad is at
                ' least 15; otherwise Total keeps its earlier value. The two blocks produce the
                ' same figures.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim XAÑOS As Double = mFINIQUITO.Antiguedad
                    ' Years taken from the finiquito's Antiguedad round up at a fraction of 0.49
                    ' or more and are truncated below it: 7.6 → 8 and 7.3 → 7.
                    If XAÑOS - System.Decimal.Truncate(XAÑOS) >= 0.49 Then
                        XAÑOS = System.Decimal.Truncate(XAÑOS) + 1
                    Else
                        XAÑOS = System.Decimal.Truncate(XAÑOS)
                    End If
                    If mTRABAJADOR.SueldoDiario > XSZ * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total = capped base × PrimaAntiguedad × years, and Cap1 records the
                        ' PrimaAntiguedad factor rather than days. With a base of 500, a factor of
                        ' 12 and 8 years, Total is 48000.
                        mCONCEPTOS.Item("33").Total = XSZ * 2 * mFINIQUITO.PrimaAntiguedad * XAÑOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * XAÑOS
                    End If
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim XAÑOS As Double = mFINIQUITO.Antiguedad
                    If XAÑOS - System.Decimal.Truncate(XAÑOS) >= 0.49 Then
                        XAÑOS = System.Decimal.Truncate(XAÑOS) + 1
                    Else
                        XAÑOS = System.Decimal.Truncate(XAÑOS)
                    End If
                    If mTRABAJADOR.SueldoDiario > XSZ * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = XSZ * 2 * mFINIQUITO.PrimaAntiguedad * XAÑOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * XAÑOS
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes Cap1 when captured and otherwise keeps its Total; the whole amount is
    ''' added to PGR1 as taxed. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and may overwrite 40B's
    ''' Total, but the amount added to PGR1 here is not revised.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If XCONCEPTOS.Item("40B").Capturado Then XCONCEPTOS.Item("40B").Total = XCONCEPTOS.Item("40B").Cap1
            XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("40B").Total
            XCONCEPTOS.Item("40B").Exento = 0
            XCONCEPTOS.Item("40B").Gravado = XCONCEPTOS.Item("40B").Total - XCONCEPTOS.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 41A takes Cap2 if it is nonzero, else Cap1, and its Total is copied into 53E.
    ''' The amount, captured or not, is added to PGR1 fully taxed.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If XCONCEPTOS.Item("41A").Capturado Then
                If XCONCEPTOS.Item("41A").Cap2 <> 0 Then
                    XCONCEPTOS.Item("41A").Total = XCONCEPTOS.Item("41A").Cap2
                Else
                    XCONCEPTOS.Item("41A").Total = XCONCEPTOS.Item("41A").Cap1
                End If
                XCONCEPTOS.Item("53E").Total = XCONCEPTOS.Item("41A").Total
            End If
            XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("41A").Total
            XCONCEPTOS.Item("41A").Exento = 0
            XCONCEPTOS.Item("41A").Gravado = XCONCEPTOS.Item("41A").Total - XCONCEPTOS.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 41C is Cap1 days at SueldoDiario, and the same amount replaces 40B's Total
    ''' with 40B fully taxed. Only 41C's Total is added to PGR1 here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If XCONCEPTOS.Item("41C").Capturado Then
                XCONCEPTOS.Item("41C").Total = XCONCEPTOS.Item("41C").Cap1 * XTRABAJADOR.SueldoDiario
                XCONCEPTOS.Item("40B").Total = XCONCEPTOS.Item("41C").Total
                XCONCEPTOS.Item("40B").Exento = 0
                XCONCEPTOS.Item("40B").Gravado = XCONCEPTOS.Item("40B").Total - XCONCEPTOS.Item("40B").Exento
            End If
            XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("41C").Total
            XCONCEPTOS.Item("41C").Exento = 0
            XCONCEPTOS.Item("41C").Gravado = XCONCEPTOS.Item("41C").Total - XCONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44, wholly exempt, from the first nonzero of Cap1 to Cap3 when captured, or
    ''' else from the saldo 54 balance plus this run's concept 42. EX44 is overwritten here.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 in its uncaptured path but overwrites it in
    ''' its captured path, so EX44 ends up holding both only when 44 runs first and 44A is not
    ''' captured.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
                XCONCEPTO.Exento = XCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = XCONCEPTO.Exento
            Else
                ' If the collection has no 54 entry, Total and Exento keep their earlier values
                ' and 42 is added on top of them.
                If Not mSALDOS.Item("54") Is Nothing Then
                    XCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    XCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                XCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                XCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = XCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_44_LiquidacionFondoAhorroTrabajador for concept 44A using saldo
    ''' 54A. It also adds this run's concept 42, and in its uncaptured path it accumulates into EX44
    ''' instead of replacing it.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
                XCONCEPTO.Exento = XCONCEPTO.Total
                ' In the captured path EX44 is replaced, discarding any amount that 44 placed
                ' there.
                mCONCEPTOS.Item("EX44").Total = XCONCEPTO.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    XCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    XCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                XCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                XCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += XCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from captured Cap1, or from SueldoDiario × days × a factor chosen by
    ''' worker type. It then exempts the amount up to SalarioMinimoZona per day, checked against
    ''' this month's earlier 45 amounts, records the exemption in EX49 and EXEN, and adds the rest
    ''' to PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Try
            Dim XVIGENTES As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(XTRABAJADOR.Clave.Trim, XPERIODO.Ejercicio, XPERIODO.MesAcumula)
            XVIGENTES += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(XTRABAJADOR.Clave.Trim, XPERIODO.Ejercicio, XPERIODO.MesAcumula)

            Dim XDIAS15Q As Integer
            '==========================================================================================
            If XCONCEPTOS.Item("DVIG").Total <> 0 And XCONCEPTOS.Item("DNOM").Total = 0 Then
                XDIAS15Q = XCONCEPTOS.Item("DVIG").Total
            ElseIf XCONCEPTOS.Item("DVIG").Total = 0 And XCONCEPTOS.Item("DNOM").Total <> 0 Then
                XDIAS15Q = XCONCEPTOS.Item("DNOM").Total
            ElseIf XCONCEPTOS.Item("DVIG").Total <> 0 And XCONCEPTOS.Item("DNOM").Total <> 0 Then
                XDIAS15Q = XCONCEPTOS.Item("DNOM").Total
            End If
            XDIAS15Q += XCONCEPTOS.Item("SEPD").Total + XCONCEPTOS.Item("DPEND").Total
            '==========================================================================================
            Dim XSALMINDIA As Double
            Dim XSALMINMES As Double
            Dim FACTOR_VALES As Double
            Dim XEXE_VALE_DESPENSA As Double
            Dim XQ_FINAL As Date
            XSALMINDIA = gPARAMS02.SalarioMinimoZona
            ' The monthly limit is built as 30 daily amounts and then scaled back to the day
            ' count, so it equals SalarioMinimoZona × days: 250 × 15 = 3750.
            XSALMINMES = XSALMINDIA * 30
            XSALMINMES = XSALMINMES / 30 * XDIAS15Q

            Dim XTOPE_45 As Double = 0
            ' Total is cleared first, so an error before the assignment below leaves 45 at zero
            ' rather than at a stale value.
            XCONCEPTOS.Item("45").Total = XTOPE_45
            If XCONCEPTOS.Item("45").Capturado Then
                XTOPE_45 = XCONCEPTOS.Item("45").Cap1
            Else
                '== PARA TRABAJADORES SINDICALIZADOS SUELDO NORMAL 3% Y CONFIANZA 6%.
                If Mid(XTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' A TipoTrabajador starting with S uses ValesDespensaSp; any other type uses
                    ' the Cp factor.
                    FACTOR_VALES = gPARAMS02.ValesDespensaSp
                Else
                    FACTOR_VALES = gPARAMS02.ValesDespensaCp
                End If
                ' Example: 400 × 15 days × 0.06 = 360.
                XTOPE_45 = (XTRABAJADOR.SueldoDiario * XDIAS15Q) * FACTOR_VALES
            End If
            XCONCEPTOS.Item("45").Total = XTOPE_45

            ' The exemption step runs only for a nonzero amount and only when Cap2 is zero.
            ' Otherwise no exemption is recorded and nothing is added to PGR1 for 45.
            If XTOPE_45 <> 0 And XCONCEPTOS.Item("45").Cap2 = 0 Then
                If XSALMINMES > 0 Then
                    If XTOPE_45 + XANUALES.Item("45").AcumuladoMensual > XSALMINMES Then XTOPE_45 = XSALMINMES
                End If
                ' XTOPE_45 rounds up only when the fraction is above .5, so exactly .5 goes down:
                ' 360.5 stays 360 and 360.51 becomes 361.
                If XTOPE_45 - System.Decimal.Truncate(XTOPE_45) > 0.5 Then
                    XTOPE_45 = System.Decimal.Truncate(XTOPE_45) + 1
                Else
                    XTOPE_45 = System.Decimal.Truncate(XTOPE_45)
                End If
                ' The exempt part is the whole 45 Total when it plus this month's accumulated 45
                ' fits under the limit, and the limit itself otherwise. With a Total of 360,
                ' nothing accumulated and a limit of 3750, all 360 is exempt and PGR1 grows by 0.
                XEXE_VALE_DESPENSA = IIf(XCONCEPTOS.Item("45").Total + XANUALES.Item("45").AcumuladoMensual <= XSALMINMES, XCONCEPTOS.Item("45").Total, XSALMINMES)
                XCONCEPTOS.Item("EX49").Total = XEXE_VALE_DESPENSA
                XCONCEPTOS.Item("EXEN").Total += XCONCEPTOS.Item("EX49").Total
                XCONCEPTOS.Item("PGR1").Total += XCONCEPTOS.Item("45").Total - XCONCEPTOS.Item("EX49").Total
                XCONCEPTOS.Item("49").Exento = XEXE_VALE_DESPENSA
                XCONCEPTOS.Item("49").Gravado = XCONCEPTOS.Item("49").Total - XCONCEPTOS.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & XTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A from a capture only. Cap2 is used as an amount; otherwise Cap1 is
    ''' scaled from a 30-day month to this run's counted days and capped at 30 GetSalarioMinimo_
    ''' amounts rounded to whole units. Without a capture Total stays 0. The result is fully taxed
    ''' and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '=========================================================================================
        Try
            Dim XXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim XXXPERIODO As CLS_PERIODO = mPERIODO
            XXCONCEPTOS.Item("45A").Total = 0
            XXTRABAJADOR.LoadKardexBasico()
            '=========================================================================================
            Dim XDIASDELMES As Double = DateTime.DaysInMonth(Year(XXXPERIODO.FechaInicial), Month(XXXPERIODO.FechaInicial))
            ' This run's day base is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so it depends on
            ' those counters being set earlier in the run.
            Dim XAAC As Double = XXCONCEPTOS.Item("DVIG").Total + XXCONCEPTOS.Item("DVAC").Total + _
                                 XXCONCEPTOS.Item("SEPD").Total + XXCONCEPTOS.Item("DPEND").Total
            XAAC -= XXCONCEPTOS.Item("DAUS").Total
            XAAC += XXCONCEPTOS.Item("DIASO").Total
            '=========================================================================================
            Dim XAAN As Double = XCMANUALES.Item("DVIG").AcumuladoMensual + XCMANUALES.Item("DVAC").AcumuladoMensual + _
                                 XCMANUALES.Item("SEPD").AcumuladoMensual + XCMANUALES.Item("DPEND").AcumuladoMensual
            XAAN -= XCMANUALES.Item("DAUS").AcumuladoMensual
            XAAN += XCMANUALES.Item("DIASO").AcumuladoMensual
            Dim XDIAS15 As Double = XAAC + XAAN
            '=========================================================================================
            Dim XSM As Double = GetSalarioMinimo_(XXTRABAJADOR, XXXPERIODO)
            Dim XSM30 As Double = XSM * 30
            XSM30 = Round(XSM30, 0)
            '=========================================================================================
            If XXCONCEPTOS.Item("45A").Capturado Then
                If XXCONCEPTOS.Item("45A").Cap2 <> 0 Then
                    XXCONCEPTOS.Item("45A").Total = XXCONCEPTOS.Item("45A").Cap2
                Else
                    ' Example: Cap1 900 and 15 counted days give 900 / 30 × 15 = 450. With a
                    ' minimum of 250 the cap is 7500, so 450 stands.
                    XXCONCEPTOS.Item("45A").Total = XXCONCEPTOS.Item("45A").Cap1 / 30 * XAAC
                    If XXCONCEPTOS.Item("45A").Total > XSM30 Then XXCONCEPTOS.Item("45A").Total = XSM30
                End If
            Else
            End If
            XXCONCEPTOS.Item("PGR1").Total += XXCONCEPTOS.Item("45A").Total
            XXCONCEPTOS.Item("45A").Exento = 0
            XXCONCEPTOS.Item("45A").Gravado = XXCONCEPTOS.Item("45A").Total - XXCONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 49Y takes the first nonzero capture, or else the saldo 64 balance when that entry
    ''' exists; it sets no exempt or PGR values.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    XCONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from a capture; otherwise its Total is left as it is.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the run's income tax from the month's taxable base: this run's PGR1 plus PGR1
    ''' already accumulated this month, or a captured PGR1 Cap1 alone. The base is looked up in the
    ''' tax tables, and tax and credit already charged this month are subtracted. A positive net
    ''' goes to 51, and a negative one becomes 51A prorated by the run's days. Captures on IMP1,
    ''' CRED, 51 and 51A override the matching steps.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Try
            Dim xNumero As Integer
            Dim xBase As Double
            Dim xISR As Double

            Dim xSaldo As Double
            Dim xCredito As Double

            Dim XSEPTIMO As Double

            Dim tTABLA As CLS_TABLAS_IMPUESTOS
            Dim tTABLACRED As CLS_TABLAS_IMPUESTOS
            Dim tTABLASUBS As CLS_TABLAS_IMPUESTOS
            Dim tLimInf As Double
            Dim CuotaFija As Double
            Dim Excedente As Double

            xNumero = XPERIODO.SecuenciasMes - XPERIODO.SecuenciaActual + 1
            ' XSEPTIMO is the run's paid days (DVIG + DVAC + SEPD + DPEND), used only to prorate a
            ' negative balance.
            XSEPTIMO = XCONCEPTOS.Item("DVIG").Total + XCONCEPTOS.Item("DVAC").Total + _
                       XCONCEPTOS.Item("SEPD").Total + XCONCEPTOS.Item("DPEND").Total
            If xNumero <= 0 Then xNumero = 1

            ' A captured PGR1 replaces both its own Total and the base, so in that case the
            ' month's accumulated PGR1 is not added.
            If XCONCEPTOS.Item("PGR1").Capturado Then
                XCONCEPTOS.Item("PGR1").Total = XCONCEPTOS.Item("PGR1").Cap1
                xBase = XCONCEPTOS.Item("PGR1").Total
            Else
                xBase = XCONCEPTOS.Item("PGR1").Total + XANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' Each lookup returns the bracket row for xBase; the 113 row feeds the tax, and the
            ' 115 row's CuotaFija feeds the credit.
            tTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(xBase)

            tTABLACRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(xBase)
            tTABLASUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(xBase)

            '===============================================================================
            If XCONCEPTOS.Item("IMP1").Capturado Then
                XCONCEPTOS.Item("IMP1").Total = XCONCEPTOS.Item("IMP1").Cap1
            Else
                tLimInf = tTABLA.LimiteInferior
                CuotaFija = tTABLA.CuotaFija
                Excedente = tTABLA.Excedente / 100

                ' The bracket formula is (base − lower limit) × rate + fixed fee, with Excedente
                ' given in percent. Base 10000, lower limit 8000, rate 21.36 and fee 900 give 2000
                ' × 0.2136 + 900 = 1327.20. With 600 already charged this month, IMP1 is 727.20.
                xISR = ((xBase - tLimInf) * Excedente) + CuotaFija
                XCONCEPTOS.Item("IMP1").Total = xISR - XANUALES.Item("IMP1").AcumuladoMensual
            End If

            If XCONCEPTOS.Item("CRED").Capturado Then
                XCONCEPTOS.Item("CRED").Total = XCONCEPTOS.Item("CRED").Cap1
            Else
                xCredito = tTABLASUBS.CuotaFija
                ' The credit is the bracket's CuotaFija less the credit already granted this
                ' month.
                XCONCEPTOS.Item("CRED").Total = xCredito - XANUALES.Item("CRED").AcumuladoMensual
            End If

            xSaldo = XCONCEPTOS.Item("IMP1").Total - XCONCEPTOS.Item("CRED").Total
            '===============================================================================
            If xSaldo > 0 Then

                XCONCEPTOS.Item("51").Total = xSaldo
                XCONCEPTOS.Item("51A").Total = 0

            Else
                XCONCEPTOS.Item("51").Total = 0
                ' A non-positive balance is scaled from 30 days to the run's days and kept
                ' negative in 51A: −90 over 15 days gives −45.
                xSaldo = xSaldo / 30 * XSEPTIMO
                XCONCEPTOS.Item("51A").Total = xSaldo

            End If

            If XCONCEPTOS.Item("51").Capturado Then
                XCONCEPTOS.Item("51").Total = XCONCEPTOS.Item("51").Cap1
                XCONCEPTOS.Item("51A").Total = 0
            End If

            ' 51A is checked last, so if both 51 and 51A are captured, 51A wins and 51 ends at 0.
            If XCONCEPTOS.Item("51A").Capturado Then
                XCONCEPTOS.Item("51A").Total = XCONCEPTOS.Item("51A").Cap1
                XCONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & XTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Without a capture, concept 53 copies 45's Total, floored at 0, so it must run after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If XCONCEPTOS.Item("53").Capturado Then
                XCONCEPTOS.Item("53").Total = XCONCEPTOS.Item("53").Cap1
            Else
                If XCONCEPTOS.Item("45").Total < 0 Then
                    XCONCEPTOS.Item("53").Total = 0
                Else
                    XCONCEPTOS.Item("53").Total = XCONCEPTOS.Item("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54B comes from a capture. Otherwise, when saldo 54 exists, it is the 54 and 54A
    ''' balances plus twice this run's concept 42, less the 54B already accumulated this year.
    ''' Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim XAUN As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim XCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    XCONCEPTO.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (XCONCEPTOS.Item("42").Total * 2) - XAUN
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets concept 58 and then sets it from a capture or, when DVIG is nonzero, by company and
    ''' CategoriaFactor rules. When no rule applies it stays 0.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim XXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim AN58 As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim XSALMINDIA As Double = gPARAMS02.SalarioMinimoZona
        '=========================================================================================
        Try
            XXCONCEPTOS.Item("58").Total = 0
            If XXCONCEPTOS.Item("58").Capturado Then
                XXCONCEPTOS.Item("58").Total = XXCONCEPTOS.Item("58").Cap1
            ElseIf XXCONCEPTOS.Item("DVIG").Total <> 0 Then
                ' The flat gPARAMS02.CuotaSindicalMonto applies to CategoriaFactor S workers of
                ' companies outside the listed keys when that amount is nonzero. It also applies
                ' to company 005 outside branch 005, whatever the category.
                If (XTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (XTRABAJADOR.ClaveCompania.Trim <> "001" And XTRABAJADOR.ClaveCompania.Trim <> "002" And XTRABAJADOR.ClaveCompania.Trim <> "003" And XTRABAJADOR.ClaveCompania.Trim <> "004" And XTRABAJADOR.ClaveCompania.Trim <> "006" And XTRABAJADOR.ClaveCompania.Trim <> "012" And XTRABAJADOR.ClaveCompania.Trim <> "009")) Or (XTRABAJADOR.ClaveCompania.Trim = "005" And XTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    XXCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf XTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If XTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' Company 003 charges 3% of SueldoDiario per DNOM day: 400 × 0.03 × 15 =
                        ' 180.
                        XXCONCEPTOS.Item("58").Total = XTRABAJADOR.SueldoDiario * 0.03 * XXCONCEPTOS.Item("DNOM").Total
                    End If
                    ' Company 009 charges twice the flat amount minus what was already charged
                    ' this month: 100 × 2 − 100 = 100.
                    If XTRABAJADOR.ClaveCompania.Trim = "009" And XXCONCEPTOS.Item("DNOM").Total > 0 Then
                        '== SE PAGA MAS EN EL PAGO MENSUAL
                        XXCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - AN58.Item("58").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 and 012, to CategoriaFactor S, and when there is
    ''' at least one DNOM day. Without a capture it tops the month up to 69: with 30 already charged
    ''' this month it charges 39, and at 69 or more the Total is left unchanged.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        '=========================================================================================
        Try
            If XTRABAJADOR.ClaveCompania.Trim = "009" Or XTRABAJADOR.ClaveCompania.Trim = "012" Then
                If XTRABAJADOR.CategoriaFactor.Trim = "S" And XCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If XCONCEPTOS.Item("58A").Capturado Then
                        XCONCEPTOS.Item("58A").Total = XCONCEPTOS.Item("58A").Cap1
                    ElseIf XANUALES.Item("58A").AcumuladoMensual < 69 Then
                        XCONCEPTOS.Item("58A").Total = 69 - XANUALES.Item("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B, but tops the month up
    ''' to 5 instead of 69.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        '=========================================================================================
        Try
            If XTRABAJADOR.ClaveCompania.Trim = "009" Or XTRABAJADOR.ClaveCompania.Trim = "012" Then
                If XTRABAJADOR.CategoriaFactor.Trim = "S" And XCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If XCONCEPTOS.Item("58B").Capturado Then    '== OTROS DESCUENTOS SINDICAL
                        XCONCEPTOS.Item("58B").Total = XCONCEPTOS.Item("58B").Cap1
                    ElseIf XANUALES.Item("58B").AcumuladoMensual < 5 Then
                        XCONCEPTOS.Item("58B").Total = 5 - XANUALES.Item("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 is nonzero in this run, and
    ''' ProcesarCalculoFiniquito calls this method only when DVIG is positive. Without a capture it
    ''' tops the bimester up to gPARAMS02.PolizaSeguroInfonavit: a 150 policy with 100 already
    ''' charged gives 50.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        '=========================================================================================
        Try
            If XCONCEPTOS.Item("56").Total <> 0 Then
                If XCONCEPTOS.Item("66").Capturado Then
                    ' Captures are tried in the order Cap1, Cap2, Cap3; when all are zero the
                    ' final branch sets Total to Cap1, which is then 0.
                    If XCONCEPTOS.Item("66").Cap1 <> 0 Then
                        XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap1
                    ElseIf XCONCEPTOS.Item("66").Cap2 <> 0 Then
                        XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap2
                    ElseIf XCONCEPTOS.Item("66").Cap3 <> 0 Then
                        XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap3
                    Else
                        XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap1
                    End If
                Else
                    If XANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        XCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - XANUALES.Item("66").AcumuladoBimestral
                    Else
                        XCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                XCONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is set from Cap1 only when captured; otherwise it keeps its value.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        '==========================================================================================
        Try
            If XCONCEPTOS.Item("99").Capturado Then
                XCONCEPTOS.Item("99").Total = XCONCEPTOS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function


    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XXPERIODO As CLS_PERIODO = mPERIODO
        Dim XFECHA2 As Date
        Dim XFECHA1 As Date
        Dim XDIASAUSENTISMO As Integer = 0
        Dim XDIASAUSENTISMO2 As Integer = 0
        Dim XDIAIS As Integer = 0
        Try
            If XXCONCEPTOS.Item("DINCAP").Capturado Then
                XXCONCEPTOS.Item("DINCAP").Total = XXCONCEPTOS.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    XFECHA1 = XXPERIODO.FechaCorteInicial
                    XFECHA2 = XXPERIODO.FechaCorteFinal
                Else
                    XFECHA1 = XXPERIODO.FechaInicial
                    XFECHA2 = XXPERIODO.FechaFinal
                End If

                If XXTRABAJADOR.FechaUltimoMov >= XFECHA1 And XXTRABAJADOR.FechaUltimoMov <= XFECHA2 Then
                    XFECHA1 = XXTRABAJADOR.FechaUltimoMov
                End If

                Dim xdtAUSENTISMOS As DataTable = XXTRABAJADOR.GetAusentismos()
                Dim XFILTRO As String
                If Not xdtAUSENTISMOS Is Nothing Then
                    XFILTRO = "(fecha_ausentismo>=#" + Format(XFECHA1, "MM/dd/yyyy") + "#) AND " + _
                              "(fecha_ausentismo<=#" + Format(XFECHA2, "MM/dd/yyyy") + "#) AND " + _
                              "(tipo_ausentismo IN ('I'))"
                    Dim xdrAUSENTISMOS() As DataRow
                    xdrAUSENTISMOS = xdtAUSENTISMOS.Select(XFILTRO)
                    ' Each matching row counts as one day; with no absence table the count is 0.
                    XDIAIS = xdrAUSENTISMOS.Length
                End If
                XXCONCEPTOS.Item("DINCAP").Total = XDIAIS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF comes from a capture or, when PagoVigencia is NO, from the rows of the global
    ''' gdtFALTAS whose cve146 column equals the worker key; the count is stored in both Cap1 and
    ''' Total. With any other PagoVigencia value and no capture, DIASF is left as it was.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XXPERIODO As CLS_PERIODO = mPERIODO
        Dim XFECHA2 As Date, XFECHA1 As Date
        Dim XDIASAUSENTISMO As Integer
        Dim XFILTRO As String
        Dim XDRAUSENTISMOS() As DataRow
        '=========================================================================================
        Try
            XDIASAUSENTISMO = 0
            If XXCONCEPTOS.Item("DIASF").Capturado Then
                '== SE FUERON DOS DIAS FALTA EN LA QUINCENA SE CAPTURO COMO ANUAL, SE PONE ESTE VALOR DE DIAS CAPTURADOS MENSUALES
                XXCONCEPTOS.Item("DIASF").Total = XXCONCEPTOS.Item("DIASF").Cap1
            ELSE
                If gPARAMS02.PagoVigencia = "NO" Then
                    '==========================================================================================
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        XFECHA1 = XXPERIODO.FechaCorteInicial
                        XFECHA2 = XXPERIODO.FechaCorteFinal
                    Else
                        XFECHA1 = XXPERIODO.FechaInicial
                        XFECHA2 = XXPERIODO.FechaFinal
                    End If
                    If XXTRABAJADOR.FechaUltimoMov >= XFECHA1 And XXTRABAJADOR.FechaUltimoMov <= XFECHA2 Then
                        XFECHA1 = XXTRABAJADOR.FechaUltimoMov
                    End If
                    '==========================================================================================
                    XFILTRO = "(cve146='" & XXTRABAJADOR.Clave.Trim & "')"
                    XDRAUSENTISMOS = gdtFALTAS.Select(XFILTRO)
                    '==========================================================================================
                    XDIASAUSENTISMO = XDRAUSENTISMOS.Length
                    ' Workers with ClaveTipoNomina 1 are limited to 6 days, so 8 matching rows
                    ' give 6.
                    If XXTRABAJADOR.ClaveTipoNomina.Trim = "1" And XDIASAUSENTISMO > 6 Then XDIASAUSENTISMO = 6
                    XXCONCEPTOS.Item("DIASF").Cap1 = XDIASAUSENTISMO
                    XXCONCEPTOS.Item("DIASF").Total = XDIASAUSENTISMO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is Cap1 when captured or nonzero, and otherwise DiasTrabajados less DVAC, floored at 0,
    ''' so DVAC must be set first. Under PagoConfianza, a worker whose TipoTrabajador is not SA is
    ''' limited to 15 − DVAC when the period is month-end with at least 15 period days and more than
    ''' 15 worked days. For example, 16 worked days and 3 vacation days give 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XDIASTRABAJADOS As Integer = 0
        Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XPERIODO As CLS_PERIODO = mPERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        '==========================================================================================
        Try
            If XCONCEPTOS.Item("DVIG").Cap1 <> 0 Or XCONCEPTOS.Item("DVIG").Capturado Then
                XCONCEPTOS.Item("DVIG").Total = XCONCEPTOS.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza Then
                If XTRABAJADOR.TipoTrabajador.Trim <> "SA" And XPERIODO.IsMesFin Then
                    If XPERIODO.Dias >= 15 And XTRABAJADOR.DiasTrabajados > 15 Then
                        XCONCEPTOS.Item("DVIG").Total = 15 - XCONCEPTOS.Item("DVAC").Total
                    Else
                        XCONCEPTOS.Item("DVIG").Total = XTRABAJADOR.DiasTrabajados - XCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    XCONCEPTOS.Item("DVIG").Total = XTRABAJADOR.DiasTrabajados - XCONCEPTOS.Item("DVAC").Total
                End If
            Else
                XCONCEPTOS.Item("DVIG").Total = XTRABAJADOR.DiasTrabajados - XCONCEPTOS.Item("DVAC").Total
            End If
            If XCONCEPTOS.Item("DVIG").Total < 0 Then XCONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & XTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, and subtracts them from DVIG, floored at 0. Because it subtracts, it must run after
    ''' DVIG is set, and only once per run.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim XXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim XXPERIODO As CLS_PERIODO = mPERIODO
        Dim XDIASAUSENTISMO As Integer = 0
        Dim XFILTRO As String
        Dim XDRAUSENTISMOS() As DataRow
        Dim XFECHA1 As Date
        Dim XFECHA2 As Date
        Dim XMES As Integer
        Dim XANIO As Integer
        '==========================================================================================
        Try
            ' XFECHA1 and XFECHA2 are built from text as the 23rd of the previous month through
            ' the 22nd of the cut-off month; a January cut-off wraps to month 12 of the previous
            ' year. The string-to-Date conversion follows the current culture's day/month order.
            XMES = XXPERIODO.FechaCorteFinal.Month.ToString - 1
            XANIO = XXPERIODO.FechaCorteFinal.Year.ToString
            If XMES <= 0 Then
                XMES = 12
                XANIO -= 1
            End If
            XFECHA1 = "23/" & XMES & "/" & XANIO
            XFECHA2 = "22/" & XXPERIODO.FechaCorteFinal.Month.ToString & "/" & XXPERIODO.FechaCorteFinal.Year.ToString

            Dim xdtAUSENTISMOS As DataTable = XXTRABAJADOR.GetAusentismos()
            If Not xdtAUSENTISMOS Is Nothing Then
                XFILTRO = "(fecha_ausentismo>=#" + Format(XXPERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " + _
                          "(fecha_ausentismo<=#" + Format(XXPERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " + _
                          "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                XDRAUSENTISMOS = xdtAUSENTISMOS.Select(XFILTRO)
                XDIASAUSENTISMO = XDRAUSENTISMOS.Length
            End If

            XXCONCEPTOS.Item("DAUS").Total = 0
            XXCONCEPTOS.Item("DAUS").Total = XDIASAUSENTISMO
            XXCONCEPTOS.Item("DVIG").Total -= XXCONCEPTOS.Item("DAUS").Total
            If XXCONCEPTOS.Item("DVIG").Total < 0 Then XXCONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' Net pay is rounded to whole units, and the difference is stored in REDO and added to
            ' DEDU, so PERC − DEDU matches the rounded TOTA. Example: 1234.56 rounds to 1235, REDO
            ' = −0.44 and DEDU drops by 0.44, while 1234.40 gives 1234 and REDO 0.40. Math.Round
            ' rounds .5 to even, so 1234.50 gives 1234.
            XCONCEPTOS.Item("TOTA").Total = XCONCEPTOS.Item("PERC").Total - XCONCEPTOS.Item("DEDU").Total
            Dim XVTOT As Double
            Dim XCENTS As Double
            XVTOT = Round(XCONCEPTOS.Item("TOTA").Total, 0)
            XCENTS = XCONCEPTOS.Item("TOTA").Total - XVTOT
            XCENTS = Round(XCENTS, 2)
            XCONCEPTOS.Item("REDO").Total = XCENTS
            XCONCEPTOS.Item("TOTA").Total = XVTOT
            XCONCEPTOS.Item("DEDU").Total += XCONCEPTOS.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    '== INDEMNIZACION EXENTA
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits concepts 32, 32A and 33 into exempt and taxed parts under one cap of
        ' gPARAMS02.SalarioMinimoDf × 90 × Antiguedad rounded to whole years. The cap is used up
        ' in the order 32, 32A, 33, so a later concept gets only what the earlier ones left.
        ' Results go to EX32, EX32A and EX33 and to each concept's Exento and Gravado, so this
        ' must run after all three amounts are computed.
        Try
            ' Round uses banker's rounding: 4.5 years gives 4 and 5.5 gives 6.
            Dim XANTIG As Integer = Round(mTRABAJADOR.Antiguedad, 0)
            Dim XSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf
            Dim XTOPE90DIAS As Double = XSALARIO_MINIMO * 90 * XANTIG
            Dim XREFERENCIASG As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Dim X32 As Double = mCONCEPTOS.Item("32").Total
            Dim X32A As Double = mCONCEPTOS.Item("32A").Total
            Dim X33 As Double = mCONCEPTOS.Item("33").Total
            Dim XRM32 As Double = 0
            Dim XRM32A As Double = 0
            Dim XRM33 As Double = 0

            If XREFERENCIASG > 0 Then
                ' Example: a minimum of 250 and 4 years give a cap of 90000. With 32 = 80000, 32A
                ' = 15000 and 33 = 5000 (sum 100000), 32 is fully exempt, 32A gets the remaining
                ' 10000 and 33 gets 0. That leaves 5000 taxed in each of 32A and 33.
                If XREFERENCIASG <= XTOPE90DIAS Then
                    XRM32 = X32
                    XRM32A = X32A
                    XRM33 = X33
                Else
                    ' Once a concept reaches the remaining cap, the concepts after it stay at 0
                    ' exempt.
                    If X32 >= XTOPE90DIAS Then
                        XRM32 = XTOPE90DIAS
                    Else
                        XRM32 = X32
                        If X32A >= XTOPE90DIAS - XRM32 Then
                            XRM32A = XTOPE90DIAS - XRM32
                        Else
                            XRM32A = X32A
                            If X33 >= XTOPE90DIAS - XRM32 - XRM32A Then
                                XRM33 = XTOPE90DIAS - XRM32 - XRM32A
                            Else
                                XRM33 = X33
                            End If
                        End If
                    End If
                End If
            Else
                ' A zero or negative sum exempts nothing.
                XRM32 = 0
                XRM32A = 0
                XRM33 = 0
            End If

            mCONCEPTOS.Item("EX32").Total = XRM32
            mCONCEPTOS.Item("EX32A").Total = XRM32A
            mCONCEPTOS.Item("EX33").Total = XRM33

            mCONCEPTOS.Item("32").Exento = XRM32
            mCONCEPTOS.Item("32A").Exento = XRM32A
            mCONCEPTOS.Item("33").Exento = XRM33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
            '==========================================================================================
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    '== MAIN
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO, _
                                    ByVal LiqPrestamos As Boolean)
        ' Runs the whole final calculation in a fixed order on the shared collection: day
        ' counters, perceptions, the indemnity exemption split, perception and exempt totals,
        ' balances and deductions, income tax, other deductions, provisions, and final totals.
        ' Later steps read Totals written by earlier ones, so reordering changes the result. The
        ' steps in this class catch their own errors, so a failing step is reported and the rest
        ' still run.
        Try
            With Me
                ' Day counters run first because the perception steps in this class read DVIG,
                ' DVAC, DAUS, DNOM, SEPD, DPEND and DIASO.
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
                ' == SEPTIMO DIA HORAS DIARIAS
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' == PERCEPCIONES 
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
                ' From here the perception steps in this class add taxed shares to PGR1, PGR2 or
                ' PGR3 and exempt shares to EXEN without resetting those totals, so each step must
                ' run once per calculation.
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
                ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, because
                ' it seeds concept 21 with the vacation days and marks it captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The three indemnity amounts are computed before c_EXENTOS_INDEMNIZACION_, which
                ' reads their Totals to share the exemption cap.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 41C runs after 40B and may replace 40B's Total; the PGR1 amount that 40B added
                ' is not revised.
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 45 is set here, before d_53_VALES_DESPENSA_FIN copies it among the
                ' deductions.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' PERC is computed here for the exempt and taxable totals, and again near the end
                ' after later steps have changed the concepts.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' == EXENTOS Y GRAVADOS DE PERCEPCIONES
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' gPARAMS02.ISPTProyectaPeriodo picks the tax routine: 1 and 3 both call
                ' d_51_ISPT_ProyectaSUBSMen_FIN, 2 calls d_51_ISPT_Proyecta, and any other value
                ' leaves 51 and 51A untouched.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                '== ACUMULADO ANUAL 86
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== REDUCCION DE CREDITO INFONAVIT SALDO NEGATIVO
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' == DEDUCCIONES LEGALIES CALCULO MENSUAL
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concepts 56 and 66 are computed only when DVIG is positive, and
                ' d_66_SEGURO_VIVIENDA_FIN_ also needs a nonzero 56. With no worked days, both
                ' keep their earlier values.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS NOMINA XCOMPAÑIA = 'IMSP'
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS NOMINA XCOMPAÑIA = 'INFP'
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS AGUINALDO
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS VACACIONES
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS SAR
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DETALLE PROVISION DIFERENCIAS PRIMA VACACIONES
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions and deductions are totalled again after every deduction and
                ' provision step so the final figures include them.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '== CALCULO DE DOS POR CIENTO SOBRE NOMINA
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' An exception that escapes a step ends the sequence here, and the later steps do not
            ' run for this worker.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub
End Class
