' Computes individual payroll concepts for one worker. Each public method reads and writes entries
' of the concept collection, keyed by code, and sets each entry's Total, Exento and Gravado. The
' taxable amounts are then added to aggregate entries such as PGR1, PGR2 and EXEN. The overtime
' method groups overtime records by week and prices each week through private helpers that return
' arrays: index 0 is the full amount, 1 the exempt part, 2 the taxed part and 3 a running exempt
' figure, which the caller passes back in as AcumEx. Errors are caught per method, shown in a
' MessageBox and not rethrown.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CALCULO
Imports LORVAVEX.ESPIRIT.CLASES

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prices pending days as whole daily wages into concept 05, taken either from the captured
    ''' DPEND value or from the days between the worker's last move and the start of this period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' DPEND is zeroed first, so when no branch below assigns it, it reads 0
                ' afterwards, while concept 05 keeps whatever it already held.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' The colon-joined statements all belong to this single-line If, so a captured
                    ' Cap1 of 0 sets nothing on concept 05.
                    If .Item("DPEND").Cap1 <> 0 Then _
                    .Item("DPEND").Total = .Item("DPEND").Cap1 _
                    : .Item("05").Cap1 = .Item("DPEND").Total _
                    : .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                Else
                    ' Automatic days only apply when the worker had no pay last period and the
                    ' last move code is A or R.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The move date must fall inside the previous period's date range,
                        ' inclusive at both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts calendar days from the move to this period's first day: a
                            ' move 3 days before the period starts gives 3, and with a daily wage
                            ' of 400 concept 05 becomes 1200.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Concept 05 is fully taxable, so its whole Total goes into PGR1 and Gravado
                ' equals Total.
                .Item("PGR1").Total += .item("05").Total
                .item("05").Exento = 0
                .item("05").Gravado = .item("05").Total - .item("05").Exento

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so any totals set before the failure stay as
            ' they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 06 from the captured value and marks all of it exempt; unlike its neighbours,
    ''' it adds nothing to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it held on entry.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .item("06").Exento = .item("06").Total
                .item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured amount into concept 07 and adds it to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Without a capture, the Total already on the entry is the one added to PGR1.
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                .Item("PGR1").Total += .item("07").Total
                .item("07").Exento = 0
                .item("07").Gravado = .item("07").Total - .item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 07, applied to concept 08.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .item("08").Total
                .item("08").Exento = 0
                .item("08").Gravado = .item("08").Total - .item("08").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08A either from the captured value or as 16 minimum wages minus concept 31.
    ''' The result is added to PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim salMin As Double
            Dim salMinO As Double

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset before any branch, so an inactive, uncaptured worker ends with 0.
                    mCONCEPTOS.Item("08A").Total = 0

                    ' Inside the inner With, the leading dot refers to the worker, so this loads
                    ' the worker's data before the concepts are read.
                    .LoadKardexBasico()
                    If mCONCEPTOS.Item("08A").Capturado Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        If mTRABAJADOR.Activo Then

                            salMin = gPARAMS02.SalarioMinimoZona
                            ' With a zone minimum of 200 the cap is 3200; if concept 31 is 2500,
                            ' 08A pays 700.
                            salMinO = salMin * 16
                            ' Concept 31 must be calculated before this method. When it is 0
                            ' nothing is paid. The difference is floored at 0, so a 31 above 16
                            ' minimum wages pays nothing.
                            If Not mCONCEPTOS.Item("31").Total = 0 Then mCONCEPTOS.Item("08A").Total = salMinO - mCONCEPTOS.Item("31").Total
                            If mCONCEPTOS.Item("08A").Total < 0 Then mCONCEPTOS.Item("08A").Total = 0

                        End If
                    End If
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("08A").Total
                    mCONCEPTOS.Item("08A").Exento = 0
                    mCONCEPTOS.Item("08A").Gravado = mCONCEPTOS.Item("08A").Total - mCONCEPTOS.Item("08A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds per-week overtime groups from the time records. For each week it splits hours into
    ''' double and triple hours and prices double hours, triple hours, festive days, rest days and
    ''' fixed hours. A weekly exempt budget (EX_TMP) is shared across those kinds of pay.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing collection returns before the Try, leaving all concepts untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim semanaAnt As Integer
            Dim tEx As CLS_TIEMPoEXTRA
            Dim Montos1 As Double
            Dim pagSec As Integer
            Dim EX_TMP As Double
            Dim nRegistros As Double
            Dim Exd As Double()
            Dim Extr As Double()
            Dim Fes As Double()
            Dim Desc As Double()
            Dim Pex As Double()
            Dim AcumEx As Double

            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' Only these three totals are zeroed. Every other figure this method
                        ' touches, including Cap1 and Exento of 10, 17, 18 and 10C and the totals
                        ' of EX17 and EX18, is added to with += onto what it already holds.
                        mCONCEPTOS.Item("10").Total = 0
                        mCONCEPTOS.Item("EX10").Total = 0
                        mCONCEPTOS.Item("11").Total = 0
                        AcumEx = 0
                        Dim colTe As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim i As Integer = 0
                        ' Records are merged only while consecutive records share a week; i ends
                        ' as the count of input records, not of weeks.
                        For Each te As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            i += 1
                            If te.Semana <> semanaAnt Then
                                tEx = New CLS_TIEMPoEXTRA
                                tEx.ClaveConcepto = te.Semana.ToString
                            Else
                                ' Reuses the group for the current week, looked up by the week
                                ' number as a string.
                                tEx = colTe(te.Semana.ToString)
                            End If

                            With tEx
                                .DescansoActuales += te.DescansoActuales
                                .DescansoAnteriores += te.DescansoAnteriores
                                .DescansoTotal += te.DescansoTotal
                                .FestivoActual += te.FestivoActual
                                .FestivoAnteriores += te.FestivoAnteriores
                                .FestivoTotal += te.FestivoTotal
                                .HorasExtraActuales += te.HorasExtraActuales
                                .HorasExtraAnteriores += te.HorasExtraAnteriores
                                .HorasExtraTotales += te.HorasExtraTotales
                                .HorasExtra_fijas += te.HorasExtra_fijas
                            End With
                            tEx.ClavePeriodo = te.ClavePeriodo
                            tEx.Semana = te.Semana

                            colTe.Add(tEx)
                            semanaAnt = te.Semana
                        Next
                        ' Reset so the second loop's first group is treated as a new week.
                        semanaAnt = 0
                        Dim pex_dia As Integer
                        Dim salMinDia As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        For Each te As CLS_TIEMPoEXTRA In colTe

                            ' Half-month categories (first letter Q) allow 10 daily minimum wages
                            ' of exempt pay per week, others 5; with a minimum of 200 that is 2000
                            ' or 1000.
                            pex_dia = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' EX_TMP is recomputed for every group, so the exempt budget never
                            ' carries over from one week to the next.
                            EX_TMP = salMinDia * pex_dia

                            ' AcumEx, the running exempt figure fed to the helpers, starts again
                            ' at 0 when the week changes.
                            If te.Semana <> semanaAnt Then AcumEx = 0
                            ' The total input record count is passed to the helpers as their
                            ' nExentos argument.
                            nRegistros = i
                            ' The first 18 hours (Q) or 9 hours (other categories) of current
                            ' overtime are paid double, the rest triple: 20 hours in a Q period
                            ' give 18 double and 2 triple.
                            pagSec = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            With te
                                .HorasExtraDobles += IIf(te.HorasExtraActuales >= pagSec, pagSec, te.HorasExtraActuales)
                                .HorasExtraTriples += IIf(te.HorasExtraActuales >= pagSec, te.HorasExtraActuales - pagSec, 0)
                            End With

                            ' Nothing below runs, and semanaAnt is not moved on, when the
                            ' truncated-week flag is set.
                            If Not tEx.IsSemanaTrunca Then
                                Exd = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, te.HorasExtraDobles, 0, nRegistros, AcumEx)
                                With mCONCEPTOS
                                    .Item("10").Cap1 += te.HorasExtraDobles
                                    .Item("10").Total += Exd(0)
                                    ' Exd(3) is the helper's running exempt figure, added onto
                                    ' AcumEx for the later helper calls.
                                    AcumEx += Exd(3)

                                    Montos1 = Exd(1)

                                    ' The exempt part is capped by the remaining weekly budget.
                                    ' With a budget of 2000 and Exd = 3000, 1500, 1500, the else
                                    ' branch exempts 1500, adds 1500 to PGR1 and leaves 500 of
                                    ' budget.
                                    If Montos1 >= EX_TMP Then
                                        ' When the budget is smaller, only the budget is exempt
                                        ' and everything above it goes to PGR1, which uses up the
                                        ' week's budget.
                                        .Item("PGR1").Total += Exd(0) - EX_TMP
                                        .Item("EX10").Total += EX_TMP
                                        .Item("10").Exento += EX_TMP
                                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                        EX_TMP = 0
                                    Else
                                        .Item("EX10").Total += Exd(1)
                                        .Item("PGR1").Total += Exd(2)
                                        .Item("10").Exento += Exd(1)
                                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                        EX_TMP -= Exd(1)
                                        EX_TMP = IIf(EX_TMP <= 0, 0, EX_TMP)
                                    End If

                                    ' Triple hours have no exempt part, so Extr(2) equals Extr(0)
                                    ' and all of it goes to PGR1.
                                    Extr = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, te.HorasExtraTriples)
                                    .Item("11").Cap1 += te.HorasExtraTriples
                                    .Item("11").Total += Extr(0)
                                    .Item("PGR1").Total += Extr(2)
                                    ' Exento is overwritten rather than added to, so concept 11
                                    ' stays fully taxable.
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                    ' Festive pay draws on the same weekly budget, after double
                                    ' hours have used their share.
                                    Fes = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, te.FestivoActual, 0, nRegistros, AcumEx)
                                    .Item("17").Cap1 += te.FestivoActual
                                    .Item("17").Total += Fes(0)
                                    AcumEx += Fes(3)
                                    Montos1 = Fes(1)
                                    ' The exempt amount before this week is kept so that PGR1
                                    ' receives only the taxed part added in this step.
                                    Dim ExAnt As Double = .Item("17").Exento

                                    If Montos1 >= EX_TMP Then
                                        If EX_TMP > 0 Then
                                            .Item("EX17").Total += EX_TMP
                                            .Item("17").Exento += EX_TMP
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            EX_TMP = 0
                                        ' Once the budget is used up, a festive amount that had an
                                        ' exempt part still records 0.01 as exempt.
                                        ElseIf .Item("17").Total <> 0 And Montos1 > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            EX_TMP = 0
                                        End If
                                    Else
                                        ' With budget left over, the whole exempt part is granted
                                        ' and subtracted from the budget.
                                        If Montos1 <> 0 Then
                                            .Item("EX17").Total += Montos1
                                            .Item("17").Exento += Montos1
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            EX_TMP -= Montos1
                                            EX_TMP = IIf(EX_TMP <= 0, 0, EX_TMP)
                                        ElseIf .Item("17").Total <> 0 And Montos1 > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            EX_TMP = 0
                                        End If
                                    End If

                                    ' Festive total minus the exempt amount granted this week: for
                                    ' a total of 800 with 300 exempted, PGR1 gains 500.
                                    .Item("PGR1").Total += Fes(0) - (.Item("17").Exento - ExAnt)

                                    ' Rest-day pay follows the same budget rules as double hours,
                                    ' using whatever budget festive pay left.
                                    Desc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, te.DescansoActuales, 0, nRegistros, AcumEx)
                                    .Item("18").Cap1 += te.DescansoActuales
                                    .Item("18").Total += Desc(0)
                                    AcumEx += Desc(3)
                                    Montos1 = Desc(1)

                                    ' With the budget already at 0 this branch runs, adding the
                                    ' full rest-day amount to PGR1 and exempting nothing.
                                    If Montos1 >= EX_TMP Then
                                        .Item("PGR1").Total += Desc(0) - EX_TMP
                                        .Item("EX18").Total += EX_TMP
                                        .Item("18").Exento += EX_TMP
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        EX_TMP = 0
                                    Else
                                        .Item("EX18").Total += Desc(1)
                                        .Item("PGR1").Total += Desc(2)
                                        .Item("18").Exento += Desc(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        EX_TMP -= Desc(1)
                                        EX_TMP = IIf(EX_TMP <= 0, 0, EX_TMP)
                                    End If

                                    ' Fixed hours are not checked against EX_TMP; their exempt
                                    ' part depends only on the helper's own cap.
                                    Pex = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, te.HorasExtra_fijas, 0, nRegistros, AcumEx)
                                    .Item("10C").Cap1 += te.HorasExtra_fijas
                                    .Item("10C").Total += Pex(0)
                                    ' The exempt part of fixed hours is pooled into EX10 together
                                    ' with double hours.
                                    .Item("EX10").Total += Pex(1)
                                    .Item("PGR1").Total += Pex(2)
                                    .Item("10C").Exento += Pex(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    AcumEx += Pex(3)

                                End With

                                semanaAnt = te.Semana
                            End If

                        Next
                        With mCONCEPTOS
                            ' The three exempt pools are added into EXEN once, after all weeks
                            ' have been processed.
                            .Item("EXEN").Total += .Item("EX10").Total
                            .Item("EXEN").Total += .Item("EX17").Total
                            .Item("EXEN").Total += .Item("EX18").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at three times an hourly rate of one eighth of the daily wage. A 400
    ''' daily wage gives 150 per hour, so 2 hours give 300, all of it taxed. Zero or negative hours
    ''' return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim montos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    montos(0) = (.SueldoDiario / 8 * 3) * Horas
                    montos(2) = montos(0)
                    montos(2) = montos(0)
                End If
            End With
            ' When an exception is caught, execution falls past the Try and the function returns
            ' Nothing, so a caller indexing the result fails in its own Try.
            Return montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice an hourly rate of one eighth of the daily wage, then splits the
    ''' amount into exempt and taxed parts under a cap of n minimum wages. The cap also applies to
    ''' the exempt amount already accumulated in AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim montos(4) As Double
        Dim SalMinQ As Double
        Dim n As Double
        Dim exentoSec As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SalMinQ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' n is 10 for categories starting with Q and 5 otherwise, matching the
                    ' caller's weekly budget.
                    n = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    exentoSec = SalMinQ * (n)
                    montos(0) = (.SueldoDiario / 8 * 2) * Horas
                    ' A worker earning no more than the minimum gets the whole amount exempt.
                    If .SueldoDiario <= SalMinQ Then
                        montos(1) = montos(0)
                        montos(3) = montos(0)
                    ElseIf (montos(0) / 2) <= exentoSec Then
                        montos(1) = montos(0) / 2
                        montos(2) = montos(0) / 2
                        montos(3) = montos(0) / 2
                    Else
                        montos(1) = exentoSec
                        montos(2) = montos(0) - exentoSec
                        montos(3) = exentoSec
                    End If

                    ' Caps the exempt part against what is already accumulated. With a cap of
                    ' 2000, AcumEx of 1800 and 500 exempt, this gives 200 exempt, 800 taxed out of
                    ' 1000, and index 3 becomes 2000.
                    If AcumEx + montos(3) > exentoSec Then
                        montos(1) = exentoSec - AcumEx
                        If montos(1) < 0 Then montos(1) = 0
                        montos(2) = montos(0) - montos(1)
                        montos(3) = exentoSec
                    Else
                        montos(3) = AcumEx + montos(3)
                    End If

                End If
            End With
            Return montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed overtime hours at twice one seventh of the daily wage per hour, with the same
    ''' exempt and taxed split as double hours.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim montos(4) As Double
        Dim SalMinQ As Double
        Dim exentoSec As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SalMinQ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap is always 5 minimum wages here, whatever the period category.
                    exentoSec = SalMinQ * 5
                    ' With a 350 daily wage, 3 hours give 350 / 7 * 2 * 3 = 300.
                    montos(0) = (.SueldoDiario / 7 * 2) * Horas
                    If .SueldoDiario <= SalMinQ Then
                        montos(1) = montos(0)
                        montos(3) = montos(0)
                    ElseIf (montos(0) / 2) <= exentoSec Then
                        montos(1) = montos(0) / 2
                        montos(2) = montos(0) / 2
                        montos(3) = montos(0) / 2
                    Else
                        montos(1) = exentoSec
                        montos(2) = montos(0) - exentoSec
                        montos(3) = exentoSec
                    End If

                    ' In this branch index 2 keeps the value from the split above and is not
                    ' recomputed.
                    If AcumEx + montos(3) > exentoSec Then
                        montos(1) = exentoSec - AcumEx
                        If montos(1) < 0 Then montos(1) = 0
                        montos(3) = exentoSec
                    Else
                        montos(3) = AcumEx + montos(3)
                    End If

                End If
            End With
            Return montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at double the daily wage per day. The exempt part is capped at 5 minimum
    ''' wages times nExentos, which the caller sets to its record count.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim montos(4) As Double
        Dim SalMinQ As Double
        Dim exentoSec As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SalMinQ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' With a minimum of 200 and nExentos of 2, the cap is 2000.
                    exentoSec = (SalMinQ * 5) * nExentos
                    ' One rest day at a 400 daily wage gives 800, of which 400 is exempt under the
                    ' half rule.
                    montos(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SalMinQ Then
                        montos(1) = montos(0)
                        montos(3) = montos(0)
                    ElseIf (montos(0) / 2) <= exentoSec Then
                        montos(1) = montos(0) / 2
                        montos(2) = montos(0) / 2
                        montos(3) = montos(0) / 2
                    Else
                        montos(1) = exentoSec
                        montos(2) = montos(0) - exentoSec
                        montos(3) = exentoSec
                    End If

                    If AcumEx + montos(3) > exentoSec Then
                        montos(1) = exentoSec - AcumEx
                        If montos(1) < 0 Then montos(1) = 0
                        montos(3) = exentoSec
                    Else
                        montos(3) = AcumEx + montos(3)
                    End If

                End If
            End With
            Return montos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices festive days like rest days, but the cap is 5 minimum wages per started day, counted
    ''' from the days themselves.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim montos(4) As Double
        Dim SalMinQ As Double
        Dim exentoSec As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SalMinQ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds a positive day count up: 1.5 days count as 2 and 2 days stay 2,
                    ' giving a cap of 2000 at a minimum of 200.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    exentoSec = (SalMinQ * 5) * nExentos
                    montos(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SalMinQ Then
                        montos(1) = montos(0)
                        montos(3) = montos(0)
                    ElseIf (montos(0) / 2) <= exentoSec Then
                        montos(1) = montos(0) / 2
                        montos(2) = montos(0) / 2
                        montos(3) = montos(0) / 2
                    Else
                        montos(1) = exentoSec
                        montos(2) = montos(0) - exentoSec
                        montos(3) = exentoSec
                    End If

                    If AcumEx + montos(3) > exentoSec Then
                        montos(1) = exentoSec - AcumEx
                        If montos(1) < 0 Then montos(1) = 0
                        montos(3) = exentoSec
                    Else
                        montos(3) = AcumEx + montos(3)
                    End If

                End If
            End With
            Return montos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured amount into concept 10A and adds it to PGR1 as fully taxable; without a
    ''' capture, the existing Total is used.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .item("10A").Total
                .item("10A").Exento = 0
                .item("10A").Gravado = .item("10A").Total - .item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function


End Class
