' Computes several pay concepts for one worker by reading and writing entries of a concept
' collection keyed by code strings such as "05", "08A", "10" or "EX17". Each public method takes a
' captured amount (Capturado/Cap1) when one exists, or else derives the amount from the worker's
' daily salary and the global parameters in gPARAMS02, and then sets Total, Exento and Gravado.
' Several methods also add into shared accumulator entries (PGR1, PGR2, EXEN), so each should run
' once per calculation. p_08A reads concept 31, so it needs that total set first. The overtime
' method relies on private helpers that return fixed-size Double arrays, and every method catches
' its own exceptions and shows them in a message box instead of rethrowing.
Option Strict Off
Option Explicit On
Imports Core.Interfaces
Imports LORVAVEX.ESPIRIT.Constantes
Imports Logic.Classes
Imports Procnasa.Classes
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets pending days (DPEND) and their amount (05), taking them from a capture when there is
    ''' one and otherwise deriving them for operation "N" from a start or re-entry date that fell in
    ''' the previous period. Example: days = 11 and SueldoDiario = 300 gives 05.Total = 3300.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so any path that assigns nothing leaves the concept
                ' at 0 rather than a stale value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND counts days, and its Cap1 is multiplied by the daily salary; a
                ' zero capture leaves both totals at 0.
                If .Item("DPEND").Capturado Then
                    'DIAS PENDIENTES
                    If Not (.Item("DPEND").Cap1 = 0) Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' A captured 05 is taken as a money amount, used as is without multiplying by
                    ' the salary, and DPEND stays 0.
                    If .Item("05").Capturado Then
                        If Not (.Item("05").Cap1 = 0) Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Derived days apply only when the trimmed operation code is exactly "N";
                        ' any other code leaves both totals at 0.
                        If Operacion.Trim = "N" Then
                            'changos todavia no me paga y ha trabajado menos
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                ' The movement must fall inside the previous period, bounds
                                ' included. With no perceptions in that period, the days from the
                                ' movement to the current period start were not yet paid.
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    'DIAS PENDIENTES
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' DateDiff with DayOfYear counts whole days. A movement dated
                                    ' after the current period start gives a negative count, which
                                    ' is clamped here to 0.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' Second route for a worker with no recorded movement (blank after
                                ' Trim). It uses the hire date instead of the movement date, under
                                ' the same previous-period window and clamping.
                                If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        'DIAS PENDIENTES
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                        If .Item("DPEND").Total < 0 Then
                                            .Item("DPEND").Total = 0
                                        End If
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Concept 05 is always fully taxable, whichever branch set its total, including
                ' the all-zero case.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles concept 06, which is fully exempt. A capture replaces the total; without one, the
    ''' total already on the entry is kept and moved entirely to Exento.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exento equals Total and Gravado is 0, so nothing from this concept reaches the
                ' taxable base.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 07 from its capture, adds it to the PGR1 accumulator and marks it fully
    ''' taxable. Without a capture, whatever total the entry already holds is used.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' The += makes PGR1 a running sum across concepts, so calling this method twice in
                ' one calculation counts 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0

                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07 for concept 08: capture to total, add the total to PGR1, then make it
    ''' fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                ' Adds to the shared PGR1 sum, so the call order relative to other PGR1
                ' contributors does not matter, but the call count does.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0

                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 08A from its capture, or as a top-up: 16 daily base units minus concept 31's
    ''' total. The result is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim OBJ_TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim SP_UMA As Double
                .Item("08A").Total = 0

                ' OBJ_TRAB refers to the same worker object passed in, so loading the kardex here
                ' acts on the caller's worker.
                OBJ_TRAB.LoadKardexBasico()
                Dim TOTAL As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma must be exactly "SI" to use the daily UMA. Any other value falls
                    ' back to the minimum wage DF.
                    SP_UMA = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a base of 100 gives TOTAL = 1600. If concept 31 totals 1200, then
                    ' 08A = 400.
                    TOTAL = SP_UMA * 16
                    ' When concept 31 is 0 (including not yet computed), 08A stays at 0 instead of
                    ' taking the full 16-unit amount.
                    If Not (.Item("31").Total = 0) Then
                        .Item("08A").Total = TOTAL - .Item("31").Total
                    End If
                End If
                ' Only 08A goes to PGR2 in this class, while 07 and 08 go to PGR1.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0

                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits overtime, holiday (17), rest-day (18) and fixed-overtime (10C) pay into exempt and
    ''' taxable parts. One weekly exempt budget (WKTT) is shared across these concepts in a fixed
    ''' order: doubles, triples, holiday, rest, fixed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim colHE As CLS_TIEMPoEXTRA_COLLECTION
        ' A Nothing collection exits before anything is reset, so concept totals keep their
        ' previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim tmpHE As CLS_TIEMPoEXTRA
                        Dim itemHE As CLS_TIEMPoEXTRA
                        ' Only 10, EX10 and 11 are reset here. The 17, 18, 10C, EX17, EX18 totals
                        ' and all Cap1 values are added to with +=, so they must be cleared before
                        ' this runs.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim MontoAcum As Double = 0
                        Dim SaldoEx As Double
                        Dim etpsa As Integer

                        Dim SpHorasExtras() As Double
                        Dim SpHorasTriples() As Double
                        Dim SpFestivoActual() As Double
                        Dim SpAsimilable() As Double
                        Dim SpDescanso() As Double
                        Dim SpHorasFijas() As Double
                        Dim DefaultPropVal As Double
                        Dim i As Integer
                        Dim k As Integer
                        Dim TopeFesSem As Double
                        Dim etpsa_ANT As Integer = 0
                        Dim WKFS As Double
                        Dim WKQ As Integer
                        Dim WKT3 As Integer
                        Dim IF_EXENTO As Double


                        SaldoEx = 0
                        ' First pass: merges the detail rows into one row per week in colHE, keyed
                        ' by the week number as text.
                        colHE = New CLS_TIEMPoEXTRA_COLLECTION

                        Dim it As Integer = 0
                        For Each itemHE In mCONCEPTOSHrs
                            it += 1

                            ' A new row starts only when the week differs from the previous row's
                            ' week. Rows for the same week merge only if they are adjacent, so the
                            ' input should be ordered by week.
                            If itemHE.Semana <> etpsa_ANT Then
                                tmpHE = New CLS_TIEMPoEXTRA()
                                tmpHE.ClaveConcepto = itemHE.Semana.ToString
                            Else
                                ' For a repeated week, the merged row is looked up by key and its
                                ' fields are added to below.
                                tmpHE = colHE(itemHE.Semana.ToString)
                            End If

                            tmpHE.DescansoActuales += itemHE.DescansoActuales
                            tmpHE.DescansoAnteriores += itemHE.DescansoAnteriores
                            tmpHE.DescansoTotal += itemHE.DescansoTotal
                            tmpHE.FestivoActual += itemHE.FestivoActual
                            tmpHE.FestivoAnteriores += itemHE.FestivoAnteriores
                            tmpHE.FestivoTotal += itemHE.FestivoTotal
                            tmpHE.HorasExtraActuales += itemHE.HorasExtraActuales
                            tmpHE.HorasExtraAnteriores += itemHE.HorasExtraAnteriores
                            tmpHE.HorasExtraTotales += itemHE.HorasExtraTotales
                            tmpHE.HorasExtra_fijas += itemHE.HorasExtra_fijas
                            tmpHE.ClavePeriodo = itemHE.ClavePeriodo
                            tmpHE.Semana = itemHE.Semana
                            colHE.Add(tmpHE)
                            etpsa_ANT = itemHE.Semana
                        Next
                        etpsa_ANT = 0

                        'UMA m_cal
                        DefaultPropVal = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Second pass: one iteration per merged week, each with its own exempt
                        ' budget.
                        For Each itemHE In colHE

                            ' p_Quincena
                            WKQ = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q",
                                     10,
                                     5)
                            ' WKTT is the week's exempt budget: base × 5, or × 10 when the period
                            ' category starts with "Q". Example: base 100 gives 500 for a week or
                            ' 1000 for a "Q" period. It is re-created each iteration.
                            Dim WKTT As Double = (DefaultPropVal * WKQ)
                            ' p_t3_Quincena

                            If itemHE.Semana <> etpsa_ANT Then
                                ' SaldoEx carries exempt amounts from one concept to the next
                                ' within a week and starts over at 0 when the week changes.
                                SaldoEx = 0
                            End If
                            ' WKFS is the number of raw detail rows counted in the first pass, not
                            ' the number of weeks.
                            WKFS = it
                            ' p_FS_Quincena
                            WKT3 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q",
                                       18,
                                       9)

                            ' Up to 9 hours (18 for "Q" periods) count as double time, and the
                            ' rest as triple.
                            etpsa = WKT3

                            ' Example: 12 actual hours with a threshold of 9 give 9 doubles and 3
                            ' triples. The += adds to any values already on the row.
                            itemHE.HorasExtraDobles += IIf(itemHE.HorasExtraActuales >= etpsa, etpsa, itemHE.HorasExtraActuales)
                            itemHE.HorasExtraTriples += IIf(itemHE.HorasExtraActuales >= etpsa, itemHE.HorasExtraActuales - etpsa, 0)

                            If tmpHE.IsSemanaTrunca = False Then
                                'horasextrasp
                                SpHorasExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, itemHE.HorasExtraDobles, 0, WKFS, SaldoEx, .Item("10").Exento_UMA)
                                ' The helper's result array is read by position: 0 total, 1
                                ' exempt, 2 taxable, 3 running exempt. Those positions must match
                                ' the RETHRDobles members the helper writes.
                                .Item("10").Cap1 += itemHE.HorasExtraDobles
                                .Item("10").Total += SpHorasExtras(0)
                                SaldoEx += SpHorasExtras(3)

                                ' 10 efectivo pedir filtro para exentas
                                IF_EXENTO = SpHorasExtras(1)
                                ' When the exempt part reaches the remaining budget, only the
                                ' budget is exempted and the budget is used up. This branch does
                                ' not add the taxable part to PGR1.
                                If IF_EXENTO >= WKTT Then
                                    .Item("EX10").Total += WKTT

                                    .Item("10").Exento += WKTT
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    WKTT = 0

                                Else

                                    ' Below the budget, the whole exempt part is taken, the
                                    ' taxable part goes to PGR1, and the budget shrinks, floored
                                    ' at 0.
                                    .Item("EX10").Total += SpHorasExtras(1)
                                    .Item("PGR1").Total += SpHorasExtras(2)
                                    .Item("10").Exento += SpHorasExtras(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    WKTT -= SpHorasExtras(1)

                                    WKTT = IIf(WKTT <= 0, 0, WKTT)

                                End If


                                ' Triple hours are fully taxable. Their total and position 2 go to
                                ' 11 and PGR1, and the budget is not touched.
                                SpHorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, itemHE.HorasExtraTriples)
                                .Item("11").Cap1 += itemHE.HorasExtraTriples
                                .Item("11").Total += SpHorasTriples(0)

                                .Item("PGR1").Total += SpHorasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                ' puede que falte verificar si el saldo es suficiente
                                '--------------------------------------------------------------------------------
                                'FESTIVO
                                SpFestivoActual = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, itemHE.FestivoActual, 0, WKFS, SaldoEx, .Item("17").Exento_UMA)
                                ' Holiday total and hours accumulate onto concept 17, and position
                                ' 3 of the result adds to the week's running exempt.
                                .Item("17").Cap1 += itemHE.FestivoActual
                                .Item("17").Total += SpFestivoActual(0)

                                SaldoEx += SpFestivoActual(3)

                                IF_EXENTO = SpFestivoActual(1)
                                ' This branch is taken when the exempt part reaches the budget, or
                                ' whenever budget remains and there is holiday pay and hours. With
                                ' budget left, the full exempt part from position 1 is added and
                                ' the budget drops to 0.
                                If IF_EXENTO >= WKTT Or
                                    (WKTT > 0 And Not .Item("17").Total = 0 And itemHE.FestivoActual > 0) Then
                                    'festivo
                                    If WKTT > 0 Then
                                        .Item("EX17").Total += SpFestivoActual(1)
                                        .Item("17").Exento += SpFestivoActual(1)

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        WKTT = 0
                                    Else
                                        ' With no budget left, the += 0 lines add nothing, and
                                        ' only Gravado is recomputed.
                                        If (Not .Item("17").Total = 0 And IF_EXENTO > 0) Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            WKTT = 0
                                        End If
                                    End If
                                Else
                                    ' Reached only when the exempt part is below the budget and
                                    ' the earlier conditions fail. A nonzero exempt part is added
                                    ' and reduces the budget.
                                    If Not (IF_EXENTO = 0) Then
                                        .Item("EX17").Total += IF_EXENTO
                                        .Item("17").Exento += IF_EXENTO

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        WKTT -= IF_EXENTO

                                        WKTT = IIf(WKTT <= 0, 0, WKTT)

                                    Else
                                        If (Not .Item("17").Total = 0 And IF_EXENTO > 0) Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            WKTT = 0
                                        End If
                                    End If
                                End If
                                '--------------------------------------------------------------------------------
                                'DESCANSO
                                SpDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, itemHE.DescansoActuales, 0, WKFS, SaldoEx, .Item("18").Exento_UMA)
                                ' Rest-day pay accumulates onto 18. The test value for the budget
                                ' is read from position 3 of the helper result, not position 1.
                                .Item("18").Cap1 += itemHE.DescansoActuales
                                .Item("18").Total += SpDescanso(0)

                                SaldoEx += SpDescanso(3)

                                IF_EXENTO = SpDescanso(3)
                                ' If position 3 covers the remaining positive budget, only the
                                ' budget is exempted and the budget goes to 0.
                                If IF_EXENTO >= WKTT And WKTT > 0 Then
                                    .Item("EX18").Total += WKTT
                                    .Item("18").Exento += WKTT

                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    WKTT = 0

                                Else
                                    ' With a positive budget larger than position 3, the exempt
                                    ' part from position 1 is added and subtracted from the
                                    ' budget.
                                    If IF_EXENTO > 0 And WKTT > 0 And IF_EXENTO < WKTT Then
                                        .Item("EX18").Total += SpDescanso(1)
                                        .Item("18").Exento += SpDescanso(1)

                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        WKTT -= SpDescanso(1)

                                        WKTT = IIf(WKTT <= 0, 0, WKTT)

                                    Else
                                        ' Otherwise, when 18 has a total, no exemption is added
                                        ' and the budget is set to 0, so the fixed overtime that
                                        ' follows gets none.
                                        If Not (.Item("18").Total = 0) And IF_EXENTO >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0

                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                            WKTT = 0
                                        End If
                                    End If
                                End If
                                '----------------- horas dobles fijos
                                '--------------------------------------------------------------------------------
                                'HORAS EXTRAS
                                SpHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, itemHE.HorasExtra_fijas, 0, WKFS, SaldoEx, .Item("10C").Exento_UMA)

                                ' The fixed-overtime result is read the same way, but position 1
                                ' feeds both SaldoEx and the budget test.
                                .Item("10C").Cap1 += itemHE.HorasExtra_fijas
                                .Item("10C").Total += SpHorasFijas(0)

                                SaldoEx += SpHorasFijas(1)

                                IF_EXENTO = SpHorasFijas(1)
                                ' Exempt fixed overtime is recorded in EX10, shared with the
                                ' double hours, while its own Exento is on 10C.
                                If IF_EXENTO >= WKTT And WKTT > 0 Then
                                    .Item("EX10").Total += WKTT
                                    .Item("10C").Exento += WKTT

                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    WKTT = 0

                                Else
                                    If IF_EXENTO > 0 And WKTT > 0 And IF_EXENTO < WKTT Then
                                        .Item("EX10").Total += SpHorasFijas(1)
                                        .Item("10C").Exento += SpHorasFijas(1)

                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        WKTT -= SpDescanso(1)

                                        WKTT = IIf(WKTT <= 0, 0, WKTT)

                                    Else
                                        If Not (.Item("10C").Total = 0) And IF_EXENTO >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0

                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                            WKTT = 0
                                        End If
                                    End If
                                End If


                                ' The last processed week is tracked only inside the branch above.
                                etpsa_ANT = itemHE.Semana
                            End If


                        Next
                        'EXENTO ACUMULADO
                        .Item("EXEN").Total += .Item("EX10").Total
                        ' The exempt sums of all three groups are added to EXEN. EX17 and EX18 are
                        ' not reset in this method, so earlier values carry into this sum.
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a four-slot array. When Horas is 0 or less, every slot stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim RETenCalculoHrsTriples(3) As Double
        Dim LSTrab As CLS_TRABAJADORc
        Try
            LSTrab = mTRABAJADOR
            If Horas > 0 Then
                ' Triple rate is the daily salary over 8 hours times 3. Example: 400 / 8 × 3 = 150
                ' per hour, and 3 hours give 450.
                RETenCalculoHrsTriples(RETHRTriples.pTotalE) = (LSTrab.SueldoDiario / 8 * 3) * Horas
                ' Only the total slots are filled, so the slots the caller reads as exempt stay 0.
                RETenCalculoHrsTriples(RETHRTriples.pTotalP) = RETenCalculoHrsTriples(RETHRTriples.pTotalE)
                RETenCalculoHrsTriples(RETHRTriples.pTotalP) = RETenCalculoHrsTriples(RETHRTriples.pTotalE)
            End If
            Return RETenCalculoHrsTriples
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns a five-slot array with the double-hour total, its exempt and taxable parts, and a
    ''' running exempt figure, capped by a weekly limit and by what was already exempted (AcumEx).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                Horas As Double,
                                                MontoAnterior As Double,
                                                nExentos As Integer,
                                                AcumEx As Double, ExentoUMA As Boolean) As Double()

        ' When Horas is 0 or less, all slots stay 0. After an exception, the message box shows and
        ' the function returns Nothing.
        Dim CalculoHrsDobles(4) As Double
        Dim nUMA As Double
        Dim Emonto As Double

        Dim LSTrab As CLS_TRABAJADORc
        Dim LSP As CLS_PERIODO
        Try
            LSTrab = mTRABAJADOR
            LSP = mPERIODO
            If Horas > 0 Then
                nUMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The weekly limit is 5 base units, or 10 when the category starts with "Q".
                Dim mts As Double = IIf(Mid(LSP.Categoria, 1, 1) = "Q", 10, 5)
                Emonto = nUMA * mts
                ' Double rate is the daily salary over 8 hours times 2. Example: 400 / 8 × 2 = 100
                ' per hour, and 6 hours give 600.
                CalculoHrsDobles(RETHRDobles.pTotalP) = (LSTrab.SueldoDiario / 8 * 2) * Horas
                ' At or below the minimum wage DF, the whole amount is exempt and the taxable slot
                ' stays 0.
                If LSTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CalculoHrsDobles(RETHRDobles.pExentEF) = CalculoHrsDobles(RETHRDobles.pTotalP)
                    CalculoHrsDobles(RETHRDobles.pFaltanP) = CalculoHrsDobles(RETHRDobles.pTotalP)
                Else
                    ' Otherwise half is exempt, up to the weekly limit. Example: 600 / 2 = 300 ≤
                    ' 500 gives 300 exempt and 300 taxable.
                    If CalculoHrsDobles(RETHRDobles.pTotalP) / 2 <= Emonto Then
                        CalculoHrsDobles(RETHRDobles.pExentEF) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2
                        CalculoHrsDobles(RETHRDobles.pGravadoP) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2

                        CalculoHrsDobles(RETHRDobles.pFaltanP) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2
                    Else
                        CalculoHrsDobles(RETHRDobles.pExentEF) = Emonto
                        CalculoHrsDobles(RETHRDobles.pGravadoP) = CalculoHrsDobles(RETHRDobles.pTotalP) - Emonto

                        CalculoHrsDobles(RETHRDobles.pFaltanP) = Emonto
                    End If
                End If

                ' Caps against earlier exemptions. With AcumEx 350, 350 + 300 = 650 > 500, so the
                ' exempt part becomes 150 and the taxable part 450. A negative result is floored
                ' to 0.
                If (AcumEx + CalculoHrsDobles(RETHRDobles.pFaltanP)) > Emonto Then
                    CalculoHrsDobles(RETHRDobles.pExentEF) = Emonto - AcumEx
                    If CalculoHrsDobles(RETHRDobles.pExentEF) < 0 Then CalculoHrsDobles(RETHRDobles.pExentEF) = 0
                    CalculoHrsDobles(RETHRDobles.pGravadoP) = CalculoHrsDobles(RETHRDobles.pTotalP) - CalculoHrsDobles(RETHRDobles.pExentEF)

                    CalculoHrsDobles(RETHRDobles.pFaltanP) = Emonto
                Else
                    ' Under the cap, the running figure becomes the earlier sum plus this
                    ' exemption. Example: 0 + 300 = 300.
                    CalculoHrsDobles(RETHRDobles.pFaltanP) = AcumEx + CalculoHrsDobles(RETHRDobles.pFaltanP)
                End If

            End If

            Return CalculoHrsDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as the double-hour helper, with a different rate and a fixed limit of 5 base
    ''' units. It has no AcumEx cap, so only the caller's budget limits it.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                Horas As Double,
                                                MontoAnterior As Double,
                                                nExentos As Integer,
                                                AcumEx As Double, ExentoUMA As Boolean) As Double()

        Dim CalculoHrsDobles(4) As Double
        Dim nUMA As Double
        Dim Emonto As Double

        Dim LSTrab As CLS_TRABAJADORc
        Dim LSP As CLS_PERIODO
        Try
            LSTrab = mTRABAJADOR
            LSP = mPERIODO
            If Horas > 0 Then
                nUMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The limit stays at 5 units even for "Q" periods, unlike the double-hour helper.
                Emonto = nUMA * 5
                ' The rate divides the daily salary by 7, not 8. Example: 350 / 7 × 2 = 100 per
                ' hour.
                CalculoHrsDobles(RETHRDobles.pTotalP) = (LSTrab.SueldoDiario / 7 * 2) * Horas
                If LSTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CalculoHrsDobles(RETHRDobles.pExentEF) = CalculoHrsDobles(RETHRDobles.pTotalP)
                    CalculoHrsDobles(RETHRDobles.pFaltanP) = CalculoHrsDobles(RETHRDobles.pTotalP)
                Else
                    ' Above the minimum wage DF, half of the total is exempt up to the limit, and
                    ' the remainder is taxable.
                    If CalculoHrsDobles(RETHRDobles.pTotalP) / 2 <= Emonto Then
                        CalculoHrsDobles(RETHRDobles.pExentEF) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2
                        CalculoHrsDobles(RETHRDobles.pGravadoP) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2

                        CalculoHrsDobles(RETHRDobles.pFaltanP) = CalculoHrsDobles(RETHRDobles.pTotalP) / 2
                    Else
                        CalculoHrsDobles(RETHRDobles.pExentEF) = Emonto
                        CalculoHrsDobles(RETHRDobles.pGravadoP) = CalculoHrsDobles(RETHRDobles.pTotalP) - Emonto

                        CalculoHrsDobles(RETHRDobles.pFaltanP) = Emonto
                    End If
                End If

            End If

            Return CalculoHrsDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

End Class
