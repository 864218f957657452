' Computes individual payroll concepts for one worker by reading and writing entries of a shared
' concepts collection keyed by string codes, each entry holding Capturado, Cap1, Total, Exento and
' Gravado. Most methods follow one pattern: a captured Cap1 overrides the computed amount, and
' Gravado is then set to Total minus Exento. Several methods add into running entries such as
' PGR1, PGR2 and EXEN, which they never reset, so the order of calls and any repeated calls change
' those totals. The overtime method merges time entries by week and splits hours into double and
' triple hours. For each week it calls helper functions that return Double arrays (pay, exempt,
' taxable, running exempt), and all of that week's overtime, holiday and rest concepts draw on one
' exemption cap. Exceptions are caught and shown in a MessageBox instead of being rethrown, so the
' caller continues with entries that may be only partly updated.
Imports LORVAVEX.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFN : Implements I_FORMULARIO


    '=====================================================================================================================
    '5 DIAS PENDIENTES
    '=====================================================================================================================
Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal Operacion As String)

        Try
            With mCONCEPTOS

                ' Both totals are reset first so a rerun starts from zero; if no branch below
                ' applies, both stay 0 and 05 ends with Gravado 0.
                .item("DPEND").Total = 0
                .item("05").Total = 0


                ' Priority is captured DPEND days, then a captured 05 amount, then the automatic
                ' calculation. A captured DPEND with Cap1 = 0 leaves both totals at zero and does
                ' not fall through to the later branches.
                If .item("DPEND").Capturado Then
                    If Not (.item("DPEND").Cap1 = 0) Then
                        ' Captured days become the quantity of 05 and are paid at the daily
                        ' salary, e.g. 3 days with SueldoDiario 250 give 05.Cap1 = 3 and 05.Total
                        ' = 750.
                        .item("DPEND").Total = .item("DPEND").Cap1
                        .item("05").Cap1 = .item("DPEND").Total
                        .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf .item("05").Capturado Then
                    If Not (.item("05").Cap1 = 0) Then
                        .item("05").Total = .item("05").Cap1
                    End If
                Else

                    ' Days are computed automatically only when the operation, after trimming, is
                    ' "N"; for any other operation, non-captured concepts stay at zero.
                    If Operacion.Trim = "N" Then

                        ' The worker must have had no perceptions in the previous period and a
                        ' last movement of "A" or "R". The movement date must also fall inside the
                        ' previous period's date range.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Counts days from the movement date to the start of the current
                                ' period. DayOfYear behaves like a day count here, and the week
                                ' arguments have no effect for this interval; e.g. a movement on
                                ' the 10th and a period starting on the 16th give 6 days.
                                .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' A movement dated after the period start gives a negative
                                ' difference, which is clamped to zero days.
                                If .item("DPEND").Total < 0 Then
                                    .item("DPEND").Total = 0
                                End If
                                .item("05").Cap1 = .item("DPEND").Total '(siempre que no esta capturado)
                                .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario '(siempre que no esta capturado)
                            End If


                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With no last movement (blank after trimming), the hire date takes
                            ' the place of the movement date, with the same range check and day
                            ' count as above.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                If .item("DPEND").Total < 0 Then
                                    .item("DPEND").Total = 0
                                End If
                                .item("05").Cap1 = .item("DPEND").Total '(siempre que no esta capturado)
                                .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario '(siempre que no esta capturado)
                            End If
                        End If

                    End If
                End If


                ' Concept 05 is always fully taxable: Exento is forced to 0, so Gravado equals
                ' Total.
                .item("05").Exento = 0
                .item("05").Gravado = .item("05").Total - .item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try


    End Function


    '=====================================================================================================================
    '6 REMBOLSO INFONAVIT
    '=====================================================================================================================
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' When not captured, Total keeps whatever value the entry already held; nothing is
                ' calculated for this concept.
                If .item("06").Capturado Then
                    .item("06").Total = .item("06").Cap1
                End If

                ' Concept 06 is treated as entirely exempt: Exento takes the whole Total and
                ' Gravado is 0.
                .item("06").Exento = .item("06").Total
                .item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    '=====================================================================================================================
    '7 COMPENSA RESTITUTCIONES
    '=====================================================================================================================
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Same capture rule as 06, but this concept is fully taxable.
                If .item("07").Capturado Then
                    .item("07").Total = .item("07").Cap1
                End If

                ' Adds into the PGR1 running total without resetting it, so PGR1 sums every
                ' concept that feeds it, and calling this method twice adds 07 twice.
                .item("PGR1").Total = .item("PGR1").Total + .item("07").Total
                .item("07").Exento = 0
                .item("07").Gravado = .item("07").Total - .item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    '=====================================================================================================================
    '8 COMPENSA 
    '=====================================================================================================================
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                ' A captured amount replaces Total; otherwise the existing Total is kept.
                If .item("08").Capturado Then
                    .item("08").Total = .item("08").Cap1
                End If

                ' Feeds PGR1 the same way as concept 07, with the same accumulation rule.
                .item("PGR1").Total = .item("PGR1").Total + .item("08").Total
                .item("08").Exento = 0
                .item("08").Gravado = .item("08").Total - .item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    '=====================================================================================================================
    '8A COMPENSACION CCT
    '=====================================================================================================================
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' Reset so that when nothing is captured and concept 31 is zero, 08A ends at 0.
                .Item("08A").Total = 0

                With mTRABAJADOR
                    ' Called on the worker before the calculation; nothing later in this method
                    ' reads from the worker.
                    Call .LoadKardexBasico()
                End With

                Dim SalarioIntegradoS As Double

                ' A captured Cap1 replaces the computed amount entirely.
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' The daily base is UMA_Diario when the entry's AplicaUma equals the string
                    ' "SI", and SalarioMinimoDf otherwise.
                    Dim SalarioDiarioIntegrado As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Sixteen times the daily base, e.g. a base of 100 gives 1600.
                    SalarioIntegradoS = SalarioDiarioIntegrado * 16

                    ' Computed only when concept 31 already has a non-zero total, so 31 must be
                    ' calculated before this method. The result is 16 times the base minus 31's
                    ' total, e.g. 1600 - 1200 = 400, and it is negative when 31 exceeds 1600.
                    If .item("31").Total <> 0 Then
                        .Item("08A").Total = SalarioIntegradoS - .item("31").Total
                    End If

                End If

                ' Adds into PGR2, which is not reset here, so the call order and repeated calls
                ' affect it.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function


    '=====================================================================================================================
    '10 HORAS_EXTRAS_
    '=====================================================================================================================

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without time entries the method returns before resetting concepts 10, EX10 and 11, so
        ' they keep their previous values.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try

            ' Inside the inner With, a leading-dot member refers to the concepts collection;
            ' period fields are reached through mPERIODO by name.
            With mPERIODO
                With mCONCEPTOS

                    Dim concExtra As CLS_TIEMPoEXTRA
                    Dim Item As CLS_TIEMPoEXTRA

                    ' Only these three totals are reset. The Cap1 and Exento values, and the
                    ' entries 17, 18, 10C, EX17 and EX18, are added onto whatever they already
                    ' held.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("11").Total = 0

                    Dim AcumEx As Double = 0

                    Dim ExEx10 As Double


                    Dim semanaAnt As Integer
                    Dim NumSemana As Double

                    Dim D() As Double
                    Dim u() As Double
                    Dim Ds() As Double
                    Dim Dd() As Double
                    Dim Df() As Double

                    Dim FC As Integer

                    Dim FactC As Integer
                    Dim FactE As Integer

                    ' Holds one merged object per week, keyed by the week number as a string, and
                    ' the second loop iterates over it.
                    Dim mConceptosHrs2 As New CLS_TIEMPoEXTRA_COLLECTION

                    Dim NumTotal As Integer = 0
                    Dim Monto_Total As Double
                    '
                    '=========================================================================
                    'juntando las semanas anexadas
                    '=========================================================================
                    For Each Item In mCONCEPTOSHrs
                        ' Counts original time entries, not weeks, and later becomes the nExentos
                        ' argument passed to the helpers.
                        NumTotal = NumTotal + 1

                        ' Entries are merged only when consecutive entries share the same Semana,
                        ' so the input must be grouped by week. A week that reappears after a
                        ' different week starts a new object.
                        If Item.Semana <> semanaAnt Then
                            concExtra = New CLS_TIEMPoEXTRA
                            concExtra.ClaveConcepto = Item.Semana.ToString
                        Else
                            ' Fetches the object already created for this week so the fields below
                            ' accumulate into it.
                            concExtra = mConceptosHrs2.Item(Item.Semana.ToString)
                        End If

                        With concExtra
                            ' Each hour and day field of the merged object is summed across the
                            ' entries of the same week.
                            .DescansoActuales = .DescansoActuales + Item.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + Item.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + Item.DescansoTotal

                            .FestivoActual = .FestivoActual + Item.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + Item.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + Item.FestivoTotal

                            .HorasExtraActuales = .HorasExtraActuales + Item.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + Item.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + Item.HorasExtraTotales

                            .HorasExtra_fijas = .HorasExtra_fijas + Item.HorasExtra_fijas

                            .ClavePeriodo = Item.ClavePeriodo
                            .Semana = Item.Semana
                        End With

                        mConceptosHrs2.Add(concExtra)

                        semanaAnt = Item.Semana

                    Next
                    '=========================================================================
                    '=========================================================================
                    semanaAnt = 0

                    ' The daily exemption base follows concept 10's Exento_UMA flag: UMA_Diario or
                    ' SalarioMinimoDf.
                    Dim gMontoExento10 As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '
                    For Each Item In mConceptosHrs2

                        ' The exemption cap is recomputed on every iteration as the base times 10
                        ' for categories starting with "Q" and 5 otherwise, so each merged week
                        ' starts with a fresh cap; e.g. a base of 100 and a non-"Q" category give
                        ' 500.
                        FactC = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Monto_Total = gMontoExento10 * FactC

                        ' The running exempt amount restarts whenever the week changes.
                        If Item.Semana <> semanaAnt Then
                            AcumEx = 0
                        End If

                        NumSemana = NumTotal

                        ' The number of hours paid double per week is 18 for "Q" categories and 9
                        ' otherwise.
                        FactE = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        '1)  Horas Extras Dobles  
                        FC = FactE
                        ' The first FC hours are double and the rest triple, e.g. 12 hours with FC
                        ' 9 give 9 doubles and 3 triples, and 7 hours give 7 doubles and 0
                        ' triples. The += adds onto the merged object's existing values.
                        item.HorasExtraDobles += iif(Item.HorasExtraActuales >= FC, FC, item.HorasExtraActuales)
                        item.HorasExtraTriples += iif(Item.HorasExtraActuales >= FC, Item.HorasExtraActuales - FC, 0)


                        'Horas Extra Dobbleeeeees
                        If concExtra.IsSemanaTrunca = False Then
                            ' The result array holds pay in index 0, the exempt part in 1, the
                            ' taxable part in 2 and the running exempt total in 3.
                            D = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Item.HorasExtraDobles, 0, NumSemana, AcumEx, .Item("10").Exento_UMA)

                            .Item("10").Cap1 = .Item("10").Cap1 + (Item.HorasExtraDobles)
                            .Item("10").Total = .Item("10").Total + D(0)


                            ' The running exempt amount is passed into the holiday, rest and
                            ' fixed-hour helpers that follow.
                            AcumEx = AcumEx + D(3)

                            ExEx10 = D(1)


                            ' When the exempt part reaches the remaining cap, only the cap is
                            ' exempted and the cap is used up. Otherwise the whole exempt part
                            ' counts and the cap shrinks, e.g. cap 500 and D(1) 300 leave 200.
                            If ExEx10 >= Monto_Total Then

                                .Item("EX10").Total = .Item("EX10").Total + (Monto_Total) 'exento total concepto
                                .Item("10").Exento = .Item("10").Exento + Monto_Total 'exento concepto
                                ' Gravado is derived from the cumulative Total and Exento, so it
                                ' reflects every week processed so far.
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                Monto_Total = 0

                            Else
                                .Item("EX10").Total = .Item("EX10").Total + D(1) 'exento total concepto
                                ' The taxable part D(2) is added to PGR1 only in this branch.
                                .Item("PGR1").Total = .Item("PGR1").Total + D(2) 'gravado

                                .Item("10").Exento = .Item("10").Exento + D(1) 'exento concepto
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                Monto_Total = Monto_Total - D(1)

                                Monto_Total = IIf(Monto_Total <= 0, 0, Monto_Total)

                            End If

                            'Horas Extra Trriiiiiiiiples
                            u = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Item.HorasExtraTriples)

                            ' Triple hours come with no exempt part: all their pay goes to concept
                            ' 11's Total and to PGR1.
                            .Item("11").Cap1 = .Item("11").Cap1 + Item.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + u(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + u(2)


                            ' Exento of 11 stays 0, so its Gravado always equals its Total.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '4) Ex-Festivo
                            Ds = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Item.FestivoActual, 0, NumSemana, AcumEx, .Item("17").Exento_UMA)


                            ' Holiday days add to 17's quantity, and their pay adds to its Total
                            ' from index 0 of the returned array.
                            .Item("17").Cap1 = .Item("17").Cap1 + (Item.FestivoActual)

                            .Item("17").Total = .Item("17").Total + Ds(0)

                            AcumEx = AcumEx + Ds(3)
                            ExEx10 = Ds(1)

                            ' The first branch runs when the exempt part reaches the cap, or when
                            ' any cap remains and there is holiday pay and holiday days. If cap
                            ' remains, the full Ds(1) is exempted and the cap drops to zero.
                            If ExEx10 >= Monto_Total Or (Monto_Total > 0 And .Item("17").Total <> 0 And Item.FestivoActual > 0) Then
                                If Monto_Total > 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + Ds(1) 'exento total concepto

                                    .Item("17").Exento = .Item("17").Exento + Ds(1) 'exento concepto
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    Monto_Total = 0
                                Else
                                    ' When the cap is already zero, nothing is exempted; Gravado
                                    ' is recomputed, so the holiday pay becomes fully taxable.
                                    If .Item("17").Total <> 0 And ExEx10 > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0 'exento total concepto

                                        .Item("17").Exento = .Item("17").Exento + 0 'exento concepto
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        Monto_Total = 0
                                    End If
                                End If
                            Else
                                ' Below the cap, a non-zero exempt part is added in full and
                                ' deducted from the cap, which is floored at zero.
                                If ExEx10 <> 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + ExEx10 'exento total concepto

                                    .Item("17").Exento = .Item("17").Exento + ExEx10 'exento concepto
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    Monto_Total = Monto_Total - ExEx10

                                    Monto_Total = IIf(Monto_Total <= 0, 0, Monto_Total)
                                Else
                                    If .Item("17").Total <> 0 And ExEx10 > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0 'exento total concepto

                                        .Item("17").Exento = .Item("17").Exento + 0 'exento concepto
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        Monto_Total = 0
                                    End If
                                End If
                            End If


                            '5) Descanso +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                            Dd = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Item.DescansoActuales, 0, NumSemana, AcumEx, .Item("18").Exento_UMA)


                            ' Rest days add to 18's quantity, and their pay adds to its Total.
                            .Item("18").Cap1 = .Item("18").Cap1 + (Item.DescansoActuales)

                            .Item("18").Total = .Item("18").Total + Dd(0)

                            AcumEx = AcumEx + Dd(3)
                            ' The comparison uses Dd(3), while the amounts added below use either
                            ' the remaining cap or Dd(1).
                            ExEx10 = Dd(3)

                            ' When the running figure reaches the remaining cap, exactly the
                            ' remaining cap is exempted and the cap is used up.
                            If ExEx10 >= Monto_Total And Monto_Total > 0 Then
                                .Item("EX18").Total = .Item("EX18").Total + Monto_Total  'exento total concepto

                                .Item("18").Exento = .Item("18").Exento + Monto_Total 'exento concepto
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Monto_Total = 0
                            Else

                                ' A positive figure under a positive cap exempts Dd(1) and reduces
                                ' the cap, floored at zero.
                                If ExEx10 > 0 And Monto_Total > 0 And ExEx10 < Monto_Total Then
                                    .Item("EX18").Total = .Item("EX18").Total + Dd(1) 'exento total concepto

                                    .Item("18").Exento = .Item("18").Exento + Dd(1) 'exento concepto
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    Monto_Total = Monto_Total - Dd(1)

                                    Monto_Total = IIf(Monto_Total <= 0, 0, Monto_Total)
                                Else
                                    ' Otherwise nothing more is exempted; Gravado is recomputed
                                    ' from the entry's totals, and the cap is set to zero.
                                    If .Item("18").Total <> 0 And ExEx10 >= 0 Then
                                        .Item("EX18").Total = .Item("EX18").Total + 0 'exento total concepto

                                        .Item("18").Exento = .Item("18").Exento + 0 'exento concepto
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        Monto_Total = 0
                                    End If
                                End If
                            End If






                            '===========================================================================================
                            'Extras Fijas
                            '===========================================================================================
                            Df = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Item.HorasExtra_fijas, 0, NumSemana, AcumEx, .Item("10C").Exento_UMA)

                            ' Fixed overtime hours have their own concept 10C, but their exempt
                            ' amounts are credited to EX10, shared with concept 10.
                            .Item("10C").Cap1 = .Item("10C").Cap1 + (Item.HorasExtra_fijas)
                            .Item("10C").Total = .Item("10C").Total + Df(0)

                            ' Here the exempt part Df(1) is what is added to the running exempt
                            ' amount.
                            AcumEx = AcumEx + Df(1)

                            ExEx10 = Df(1)

                            ' Same three-way split as for rest days, comparing Df(1) with the
                            ' remaining cap.
                            If ExEx10 >= Monto_Total And Monto_Total > 0 Then
                                .Item("EX10").Total = .Item("EX10").Total + Monto_Total 'exento total concepto

                                .Item("10C").Exento = .Item("10C").Exento + Monto_Total 'exento concepto
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                Monto_Total = 0
                            Else
                                If ExEx10 > 0 And Monto_Total > 0 And ExEx10 < Monto_Total Then
                                    .Item("EX10").Total = .Item("EX10").Total + Df(1) 'exento total concepto

                                    .Item("10C").Exento = .Item("10C").Exento + Df(1) 'exento concepto
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    Monto_Total = Monto_Total - Df(1)

                                    Monto_Total = IIf(Monto_Total <= 0, 0, Monto_Total)
                                Else
                                    If .Item("10C").Total <> 0 And ExEx10 >= 0 Then
                                        .Item("EX10").Total = .Item("EX10").Total + 0 'exento total concepto


                                        .Item("10C").Exento = .Item("10C").Exento + 0 'exento concepto
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        Monto_Total = 0
                                    End If
                                End If
                            End If


                            ' The previous week is updated only inside this branch.
                            semanaAnt = Item.Semana

                        End If

                    Next


                    ' EXEN receives the totals of EX10, EX17 and EX18. EX17 and EX18 are not reset
                    ' in this method, so they carry in any earlier values.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    '###############################################################################

    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Four elements, 0 to 3. Only pay (0) and taxable (2) are set, so the exempt and running
        ' entries stay 0 for triple hours.
        Dim ResultadoSemana(3) As Double

        Try
            With mTRABAJADOR
                ' Zero or negative hours return an all-zero array.
                If Horas > 0 Then
                    ' The hourly rate is the daily salary over 8, paid at three times, e.g. 400
                    ' daily and 2 hours give 50 × 3 × 2 = 300.
                    ResultadoSemana(0) = .SueldoDiario / 8 * 3 * Horas
                    ResultadoSemana(2) = ResultadoSemana(0)

                    ResultadoSemana(2) = ResultadoSemana(0)

                End If


            End With

            ' If an exception occurs before this assignment, the function returns Nothing. The
            ' caller's u(0) then throws into the caller's own handler.
            SUB_HORAS_EXTRAS_TRIPLES_01_ = ResultadoSemana
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try

    End Function

    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal Horas As Double, _
                                            ByVal MontoAnterior As Double, _
                                            ByVal nExentos As Integer, _
                                            ByVal AcumEx As Double, _
                                            ByVal ExentoUMA As Boolean) As Double()


        Dim gMontoExento10 As Double
        Dim MTOEX10 As Double


        ' Index 0 is pay, 1 the exempt part, 2 the taxable part and 3 the running exempt total;
        ' index 4 is never set. Zero hours return all zeros.
        Dim ResultadoSemana(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        ' The cap for one call is the UMA or minimum-wage base times 10 for "Q"
                        ' categories and 5 otherwise.
                        gMontoExento10 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                        Dim FactC As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        MTOEX10 = gMontoExento10 * FactC

                        ' Double pay: the daily salary over 8, times 2, times hours, e.g. 400
                        ' daily and 9 hours give 50 × 2 × 9 = 900.
                        ResultadoSemana(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas


                        ' At or below the minimum wage, the whole pay is exempt and the taxable
                        ' index stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ResultadoSemana(1) = ResultadoSemana(0)
                            ResultadoSemana(3) = ResultadoSemana(0)
                        Else

                            ' Above the minimum wage, half the pay is exempt up to the cap. For
                            ' example, 900 with cap 500 gives 450 exempt and 450 taxable. With cap
                            ' 300 it gives 300 exempt and 600 taxable.
                            If ResultadoSemana(0) / 2 <= MTOEX10 Then
                                ResultadoSemana(1) = ResultadoSemana(0) / 2
                                ResultadoSemana(2) = ResultadoSemana(0) / 2
                                ResultadoSemana(3) = ResultadoSemana(0) / 2

                            Else
                                ResultadoSemana(1) = MTOEX10
                                ResultadoSemana(2) = ResultadoSemana(0) - MTOEX10
                                ResultadoSemana(3) = MTOEX10
                            End If
                        End If


                        ' When the amount already exempted plus this call's exemption exceeds the
                        ' cap, index 1 is trimmed to what remains, not below 0, and index 3
                        ' becomes the cap. For example, AcumEx 400, exempt 450 and cap 500 give
                        ' 100 and 500. Only indexes 1 and 3 change here.
                        If AcumEx + ResultadoSemana(3) > MTOEX10 Then
                            ResultadoSemana(1) = MTOEX10 - AcumEx
                            If ResultadoSemana(1) < 0 Then
                                ResultadoSemana(1) = 0
                            End If
                            ResultadoSemana(3) = MTOEX10
                        Else
                            ' Within the cap, index 3 carries the new running total, which
                            ' includes the AcumEx passed in.
                            ResultadoSemana(3) = AcumEx + ResultadoSemana(3)
                        End If

                    End If
                End With
            End With

            SUB_HORAS_EXTRAS_DOBLES_P_ = ResultadoSemana
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Like the double-hours helper but for fixed overtime hours, with a different rate and cap and
    ''' no running-total adjustment, returning the same index layout.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal Horas As Double, _
                                            ByVal MontoAnterior As Double, _
                                            ByVal nExentos As Integer, _
                                            ByVal AcumEx As Double, _
                                            ByVal ExentoUMA As Boolean) As Double()


        Dim gMontoExento10 As Double
        Dim MTOEX10 As Double

        Dim ResultadoSemana(4) As Double

        Try
            With mTRABAJADOR
            With mPERIODO
            If Horas > 0 Then

                    gMontoExento10 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The cap is always five times the base, whatever the period category.
                    MTOEX10 = gMontoExento10 * 5

                    ' Fixed hours are priced at the daily salary over 7, times 2, e.g. 350 daily
                    ' and 4 hours give 50 × 2 × 4 = 400.
                    ResultadoSemana(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas


                    ' At or below the minimum wage, everything is exempt and the taxable index
                    ' stays 0.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ResultadoSemana(1) = ResultadoSemana(0)
                    ResultadoSemana(3) = ResultadoSemana(0)
                Else

                    ' Otherwise half is exempt up to the cap, e.g. 400 gives 200 exempt, 200
                    ' taxable and 200 in index 3 with a cap of 500.
                    If ResultadoSemana(0) / 2 <= MTOEX10 Then
                        ResultadoSemana(1) = ResultadoSemana(0) / 2
                        ResultadoSemana(2) = ResultadoSemana(0) / 2
                        ResultadoSemana(3) = ResultadoSemana(0) / 2

                    Else
                        ResultadoSemana(1) = MTOEX10
                        ResultadoSemana(2) = ResultadoSemana(0) - MTOEX10
                        ResultadoSemana(3) = MTOEX10
                    End If
                End If

            End If
            End With
            End With

            ' Zero hours reach this line with an all-zero array.
            SUB_HORAS_EXTRAS_FIJAS_P_ = ResultadoSemana
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Function
        End Try

    End Function


End Class
