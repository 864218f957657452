' Computes payroll concept amounts for one worker and period. Each method reads and writes entries
' of the concept collection by code; each entry holds a captured flag, a captured value Cap1, a
' Total and its Exento/Gravado split. A captured Cap1 generally overrides the calculated figure.
' Several methods add into the shared accumulators PGR1, PGR2 and EXEN, so each call adds to
' whatever they already hold. Overtime is merged by week, split into double and triple hours, and
' priced by private helpers that return small arrays. Its exempt parts are charged against one
' weekly cap shared by doubles, holidays, rest days and fixed hours. Any exception is shown in a
' message box and swallowed.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_DRANORO_550.MODULE_APERTURA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.MODULE_GLOBAL


Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "CODIGO GENERADO EN CRYSTAL"

    ''' <summary>
    ''' Pending days (DPEND) and their pay (05) are chosen in order. First, a captured nonzero DPEND
    ''' day count is priced at the daily wage. Next, a captured nonzero 05 amount is taken as it
    ''' stands. Failing both, and only for Operacion "N" and a worker with PercPeriodoAnt of 0, days
    ''' are counted up to the current period's start. They run from a last movement of type A or R,
    ''' or from the hire date when no movement is recorded, that fell in the previous period. A
    ''' captured DPEND with Cap1 of 0 leaves both totals at 0 and skips every other branch.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at 0, so a path that assigns nothing leaves the concept empty
                ' rather than carrying an earlier value.
                .Item("DPEND").Total = 0.0#
                .Item("05").Total = 0.0#

                If .Item("DPEND").Capturado = True Then
                    If Not CDbl(.Item("DPEND").Cap1) = 0.0# Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 3 captured days at SueldoDiario 250 give 05.Total 750, with
                        ' 05.Cap1 holding the 3 days.
                        .Item("05").Total = CDbl(.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    If .Item("05").Capturado = True Then
                        If Not CDbl(.Item("05").Cap1) = 0.0# Then
                            ' Here Cap1 is already an amount, not days, so it is copied without
                            ' multiplying by the daily wage.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        If Operacion.Trim = "N" Then
                            '-------------------
                            If mTRABAJADOR.PercPeriodoAnt = 0 Then
                                If mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R" Then
                                    ' Both bounds are inclusive, so a movement on the first or
                                    ' last day of the previous period qualifies.
                                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        ' DateDiff with DayOfYear counts whole calendar days. A
                                        ' movement on the 10th and a period starting on the 16th
                                        ' of the same month give 6 days, and at SueldoDiario 300 a
                                        ' 05 total of 1800.
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                        ' A movement dated after the period start gives a negative
                                        ' difference, which is clamped to 0 days.
                                        If .Item("DPEND").Total < 0.0# Then .Item("DPEND").Total = 0.0#
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                ElseIf mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                    ' With no last movement recorded, the hire date is tested
                                    ' against the previous period instead, with the same inclusive
                                    ' bounds and day count.
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                        If .Item("DPEND").Total < 0.0# Then .Item("DPEND").Total = 0.0#
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Concept 05 is fully taxable in every branch: Exento is forced to 0, so Gravado
                ' equals Total.
                .Item("05").Exento = 0.0#
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As System.Exception
            ' The error is only shown; totals written before the failure stay as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 is fully exempt. A captured Cap1 replaces Total, otherwise the existing Total is
    ''' kept, and all of it goes to Exento with Gravado 0.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0.0#
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 07, a captured Cap1 replaces Total, the total is added to PGR1, and the whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1
                ' This adds rather than assigns, so running the method twice in one calculation
                ' counts 07 twice in PGR1.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0#
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 08 follows the same pattern as 07: captured override, addition into PGR1, fully
    ''' taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0#
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless an amount is captured, concept 08A tops up concept 31 to sixteen times a daily base.
    ''' The result is added to PGR2, not PGR1, and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SMG As Double
        Try

            ' Inside the nested With the dot refers to mCONCEPTOS, so worker members are named
            ' through mTRABAJADOR explicitly.
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("08A").Total = 0.0#
                    mTRABAJADOR.LoadKardexBasico()
                    Dim monto_capturado As Double
                    If .Item("08A").Capturado = True Then
                        .Item("08A").Total = .Item("08A").Cap1
                    Else
                        ' The daily base is the UMA when the concept's AplicaUma is "SI", and the
                        ' minimum wage otherwise.
                        SMG = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        monto_capturado = SMG * 16
                        ' The top-up applies only when 31 has a nonzero total. A base of 100 gives
                        ' 1600, and a 31 total of 1200 leaves 400 for 08A; with 31 at 0, 08A stays
                        ' 0.
                        If .Item("31").Total <> 0 Then .Item("08A").Total = CDbl(monto_capturado - .Item("31").Total) 'calculo
                    End If

                    .Item("PGR2").Total += .Item("08A").Total
                    .Item("08A").Exento = 0.0#
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

                End With

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime (10 and 11), holidays (17), rest days (18) and fixed hours (10C). Time
    ''' records are first merged into one object per week, then each week is priced through the
    ''' helpers. Each week's exempt parts are charged against a weekly cap shared in this order:
    ''' doubles, holidays, rest days, fixed hours. Triples are always taxable. Exempt amounts gather
    ''' in EX10, EX17 and EX18 and are added to EXEN at the end.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim miTIEMPoEXTRA As CLS_TIEMPoEXTRA
        ' A missing collection returns before the reset below, so 10, EX10 and 11 keep their
        ' previous totals.
        If mCONCEPTOSHrs Is Nothing Then
            Return Nothing
        End If
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Only these three totals are zeroed. The Cap1 counts of 10, 11, 17, 18
                        ' and 10C, the Exento of 10, 17, 18 and 10C, the totals of 17, 18, 10C,
                        ' EX17 and EX18, and EXEN are added to as they stand.
                        .Item("10").Total = 0.0#
                        .Item("EX10").Total = 0.0#
                        .Item("11").Total = 0.0#

                        Dim AcumEx As Double = 0
                        Dim Semana As Integer = 0

                        Dim c As CLS_TIEMPoEXTRA
                        Dim Dobles_Exentas As Double()
                        Dim Triples_Exentas As Double()
                        Dim Pago_Descanso As Double()
                        Dim Pago_Festivo As Double()
                        Dim xHorasExtraFijas_Exentas As Double()

                        Dim TotalExento As Double
                        Dim TotalGravado As Double

                        Dim n As Integer
                        Dim nExcede As Double
                        Dim PgBase As Double
                        Dim cTiempoExtra As Integer
                        Dim xNumHorasActual As Double
                        Dim CantOriginalExentasBase As Double

                        Dim numSemanas As Integer
                        Dim colSemanas As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim count As Integer = 0
                        ' count ends as the number of raw time records, not weeks, and is later
                        ' passed to the helpers.
                        For Each th As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            count = count + 1

                            ' Each record is compared only with the one before it, so records of a
                            ' week merge only when adjacent. A week number that reappears after
                            ' another week starts a fresh object.
                            If th.Semana <> Semana Then
                                miTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                                miTIEMPoEXTRA.ClaveConcepto = th.Semana.ToString
                            Else
                                ' A record of the same week as the last one fetches the object
                                ' already started, looked up in colSemanas by the week number as
                                ' text.
                                miTIEMPoEXTRA = colSemanas(th.Semana.ToString)
                            End If



                            miTIEMPoEXTRA.DescansoActuales += th.DescansoActuales
                            miTIEMPoEXTRA.DescansoAnteriores += th.DescansoAnteriores
                            miTIEMPoEXTRA.DescansoTotal += th.DescansoTotal
                            miTIEMPoEXTRA.FestivoActual += th.FestivoActual
                            miTIEMPoEXTRA.FestivoAnteriores += th.FestivoAnteriores
                            miTIEMPoEXTRA.FestivoTotal += th.FestivoTotal
                            miTIEMPoEXTRA.HorasExtraActuales += th.HorasExtraActuales
                            miTIEMPoEXTRA.HorasExtraAnteriores += th.HorasExtraAnteriores
                            miTIEMPoEXTRA.HorasExtraTotales += th.HorasExtraTotales
                            miTIEMPoEXTRA.HorasExtra_fijas += th.HorasExtra_fijas


                            miTIEMPoEXTRA.ClavePeriodo = th.ClavePeriodo
                            miTIEMPoEXTRA.Semana = th.Semana
                            colSemanas.Add(miTIEMPoEXTRA)
                            Semana = th.Semana

                        Next

                        Semana = 0
                        Dim pb As Double
                        ' The weekly cap's daily base follows concept 10's Exento_UMA flag: UMA
                        ' when set, minimum wage otherwise.
                        Dim PercSinComDob_UMA As Double = IIf(CBool(.Item("10").Exento_UMA), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim PercSinComTri_UMA As Double

                        For Each th As CLS_TIEMPoEXTRA In colSemanas


                            ' The cap is reset for every week to 10 daily bases when the period
                            ' category starts with "Q", and to 5 otherwise. A base of 100 gives
                            ' 1000 or 500 per week.
                            cTiempoExtra = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            PercSinComTri_UMA = PercSinComDob_UMA * cTiempoExtra

                            ' AcumEx, the exempt amount already counted in the week, restarts when
                            ' the week number changes. Semana is updated only at the end of a
                            ' priced week.
                            If th.Semana <> Semana Then
                                AcumEx = 0
                            End If

                            CantOriginalExentasBase = count
                            n = 36

                            ' Current overtime hours split at 36: the first 36 are doubles and the
                            ' rest triples, added to the week's counts. 40 hours give 36 doubles
                            ' and 4 triples; 20 hours give 20 doubles and 0 triples.
                            th.HorasExtraDobles = th.HorasExtraDobles + IIf(th.HorasExtraActuales >= n, n, th.HorasExtraActuales)
                            th.HorasExtraTriples = th.HorasExtraTriples + IIf(th.HorasExtraActuales >= n, th.HorasExtraActuales - n, 0)



                            ' A week is priced only when IsSemanaTrunca is False on miTIEMPoEXTRA,
                            ' the object left by the grouping loop; otherwise nothing is written
                            ' for it.
                            If miTIEMPoEXTRA.IsSemanaTrunca = False Then
                                Dobles_Exentas = SUB_HORAS_EXTRAS_DOBLES_P_(
                                                            mTRABAJADOR,
                                                            mPERIODO,
                                                            th.HorasExtraDobles,
                                                            0,
                                                            CInt(CantOriginalExentasBase),
                                                            AcumEx,
                                                            .Item("10").Exento_UMA)

                                'Resultados
                                .Item("10").Cap1 = .Item("10").Cap1 + th.HorasExtraDobles
                                ' Total gets the full double pay p(0). AcumEx grows by p(3), which
                                ' the helper has already combined with the AcumEx it received.
                                .Item("10").Total = .Item("10").Total + Dobles_Exentas(0)
                                AcumEx = AcumEx + Dobles_Exentas(3)


                                '+++++++++++++++++++++++++++++++++++++++++++++++
                                '******* C O N T R O L   E X E N T O S  *********

                                nExcede = Dobles_Exentas(1)
                                ' If the doubles' exempt part reaches the remaining cap, only the
                                ' cap is exempt, nothing goes to PGR1, and the cap is used up.
                                ' Otherwise the whole exempt part counts, the taxable part p(2)
                                ' goes to PGR1, and the cap shrinks. With a cap of 500, an exempt
                                ' 300 leaves 200 for later kinds, while an exempt 600 makes only
                                ' 500 exempt.
                                If nExcede >= PercSinComTri_UMA Then
                                    .Item("EX10").Total = .Item("EX10").Total + PercSinComTri_UMA
                                    .Item("10").Exento = .Item("10").Exento + PercSinComTri_UMA
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    PercSinComTri_UMA = 0
                                Else
                                    .Item("EX10").Total = .Item("EX10").Total + Dobles_Exentas(1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + Dobles_Exentas(2)
                                    .Item("10").Exento = .Item("10").Exento + Dobles_Exentas(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    '---------------------------------------------------------------
                                    PercSinComTri_UMA = PercSinComTri_UMA - Dobles_Exentas(1)
                                    PercSinComTri_UMA = IIf(PercSinComTri_UMA <= 0, 0, PercSinComTri_UMA)
                                    '---------------------------------------------------------------
                                End If


                                'Triples 
                                Triples_Exentas = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, th.HorasExtraTriples)
                                ' Triple-hour pay goes in full to 11.Total and PGR1, and 11 stays
                                ' fully taxable.
                                .Item("11").Cap1 = .Item("11").Cap1 + th.HorasExtraTriples
                                .Item("11").Total = .Item("11").Total + Triples_Exentas(0)
                                .Item("PGR1").Total = .Item("PGR1").Total + Triples_Exentas(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                'Festivo
                                Pago_Festivo = SUB_FESTIVO_(
                                                        mTRABAJADOR,
                                                        mPERIODO,
                                                        th.FestivoActual,
                                                        0,
                                                        CantOriginalExentasBase,
                                                        AcumEx,
                                                        .Item("17").Exento_UMA)

                                ' The holiday result is used as p(0) added to the total, p(3)
                                ' added to AcumEx, and p(1) as the candidate exempt amount.
                                .Item("17").Cap1 = .Item("17").Cap1 + th.FestivoActual
                                .Item("17").Total = .Item("17").Total + Pago_Festivo(0)
                                AcumEx = AcumEx + Pago_Festivo(3)
                                nExcede = Pago_Festivo(1)


                                '-----------------------------------------------------------------------------------------------
                                'True-Calculo de los Gravados y Exentos del  FESTIVO
                                If nExcede >= PercSinComTri_UMA Or PercSinComTri_UMA > 0 And .Item("17").Total <> 0 And th.FestivoActual > 0 Then
                                    If PercSinComTri_UMA > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + Pago_Festivo(1)
                                        .Item("17").Exento = .Item("17").Exento + Pago_Festivo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        PercSinComTri_UMA = 0
                                    Else
                                        If .Item("17").Total <> 0 And nExcede > 0 Then
                                            .Item("EX17").Total = .Item("EX17").Total + 0
                                            .Item("17").Exento = .Item("17").Exento + 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            PercSinComTri_UMA = 0
                                        End If
                                    End If
                                Else
                                    If nExcede <> 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + nExcede
                                        .Item("17").Exento = .Item("17").Exento + nExcede
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        PercSinComTri_UMA = PercSinComTri_UMA - nExcede
                                        PercSinComTri_UMA = IIf(PercSinComTri_UMA <= 0, 0, PercSinComTri_UMA)
                                    Else
                                        If .Item("17").Total <> 0 And nExcede > 0 Then
                                            .Item("EX17").Total = .Item("EX17").Total + 0
                                            .Item("17").Exento = .Item("17").Exento + 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            PercSinComTri_UMA = 0
                                        End If
                                    End If
                                End If
                                'False-Calculo de los Gravados y Exentos del  FESTIVO
                                '------------------------------------------------------------------------------------------------

                                'Descanso 
                                Pago_Descanso = SUB_DESCANSO_(
                                                      mTRABAJADOR,
                                                      mPERIODO,
                                                      th.DescansoActuales,
                                                      0,
                                                      CantOriginalExentasBase,
                                                      AcumEx,
                                                      .Item("18").Exento_UMA)


                                .Item("18").Cap1 = .Item("18").Cap1 + th.DescansoActuales
                                .Item("18").Total = .Item("18").Total + Pago_Descanso(0)
                                AcumEx = AcumEx + Pago_Descanso(3)
                                ' For rest days the cap test uses Pago_Descanso(3), the same
                                ' figure added to AcumEx, while the middle branch makes
                                ' Pago_Descanso(1) exempt.
                                nExcede = Pago_Descanso(3)


                                ' Three cases follow. If the figure reaches a positive cap, only
                                ' the cap is exempt and it closes. If the figure is positive and
                                ' below the cap, p(1) is exempt and the cap shrinks. Otherwise,
                                ' with a nonzero total and a non-negative figure, no exemption is
                                ' added, Gravado is refreshed, and the cap is set to 0.
                                If nExcede >= PercSinComTri_UMA And PercSinComTri_UMA > 0 Then
                                    .Item("EX18").Total = .Item("EX18").Total + PercSinComTri_UMA
                                    .Item("18").Exento = .Item("18").Exento + PercSinComTri_UMA
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    PercSinComTri_UMA = 0
                                Else
                                    If nExcede > 0 And PercSinComTri_UMA > 0 And nExcede < PercSinComTri_UMA Then
                                        .Item("EX18").Total = .Item("EX18").Total + Pago_Descanso(1)
                                        .Item("18").Exento = .Item("18").Exento + Pago_Descanso(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        PercSinComTri_UMA = PercSinComTri_UMA - Pago_Descanso(1)
                                        PercSinComTri_UMA = IIf(PercSinComTri_UMA <= 0, 0, PercSinComTri_UMA)
                                    Else
                                        If .Item("18").Total <> 0 And nExcede >= 0 Then
                                            .Item("EX18").Total = .Item("EX18").Total + 0
                                            .Item("18").Exento = .Item("18").Exento + 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            PercSinComTri_UMA = 0
                                        End If
                                    End If
                                End If

                                '-----------------------------------------------------------------
                                'CONTROL DE DOBLADAS LIBRERADAS
                                '-----------------------------------------------------------------
                                'XHorasExtras_Exentas
                                xHorasExtraFijas_Exentas = SUB_HORAS_EXTRAS_FIJAS_P_(
                                                        mTRABAJADOR,
                                                        mPERIODO,
                                                        th.HorasExtra_fijas,
                                                        0,
                                                         CInt(CantOriginalExentasBase),
                                                         AcumEx,
                                                         .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 = .Item("10C").Cap1 + th.HorasExtra_fijas
                                .Item("10C").Total = .Item("10C").Total + xHorasExtraFijas_Exentas(0)
                                AcumEx = AcumEx + xHorasExtraFijas_Exentas(1)
                                nExcede = xHorasExtraFijas_Exentas(1)

                                ' The same three cases as rest days apply, charged to 10C.Exento
                                ' and EX10.
                                If nExcede >= PercSinComTri_UMA And PercSinComTri_UMA > 0 Then
                                    .Item("EX10").Total = .Item("EX10").Total + PercSinComTri_UMA
                                    .Item("10C").Exento = .Item("10C").Exento + PercSinComTri_UMA
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    PercSinComTri_UMA = 0
                                Else
                                    If nExcede > 0 And PercSinComTri_UMA > 0 And nExcede < PercSinComTri_UMA Then
                                        .Item("EX10").Total = .Item("EX10").Total + xHorasExtraFijas_Exentas(1)
                                        .Item("10C").Exento = .Item("10C").Exento + xHorasExtraFijas_Exentas(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        PercSinComTri_UMA = PercSinComTri_UMA - xHorasExtraFijas_Exentas(1)
                                        PercSinComTri_UMA = IIf(PercSinComTri_UMA <= 0, 0, PercSinComTri_UMA)
                                    Else
                                        If .Item("10C").Total <> 0 And nExcede >= 0 Then
                                            .Item("EX10").Total = .Item("EX10").Total + 0
                                            .Item("10C").Exento = .Item("10C").Exento + 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            PercSinComTri_UMA = 0
                                        End If
                                    End If
                                End If
                                ' Recording the week here is what lets the next week with a
                                ' different number reset AcumEx.
                                Semana = th.Semana
                            End If
                        Next

                        ' EX10 already includes fixed-hours exemptions, so EXEN receives doubles,
                        ' fixed hours, holiday and rest-day exemptions; EXEN is not zeroed first.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' On error the method shows the message and returns Nothing, leaving whatever concepts
            ' were already updated.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-hour pay is the daily wage over 8 hours, times 3, per hour. p(0) is the pay and p(2)
    ''' the same taxable amount, while p(1) and p(3) stay 0. SueldoDiario 400 and 4 hours give 50 ×
    ''' 3 × 4 = 600; zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal Horas As Double) As Double()

        Dim p(3) As Double
        With mTRABAJADOR
            Try
                If Horas > 0 Then
                    p(0) = .SueldoDiario / 8 * 3 * Horas
                    p(2) = p(0)
                    p(2) = p(0)

                End If
                Return p

            Catch ex As System.Exception
                ' After the message the function returns Nothing, so a caller indexing the result
                ' fails inside its own handler.
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function
    ''La contemplo como exenta Services
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal Horas As Double,
                                           ByVal MontoAnterior As Double,
                                           ByVal nExentos As Integer,
                                           ByVal AcumEx As Double,
                                           ByVal ExentoUMA As Boolean) As Double()

        Dim SMG As Double
        ' The result slots are p(0) double pay, p(1) exempt part for this call, p(2) taxable part,
        ' and p(3) exempt running total for the week. Zero or negative hours leave all slots at 0.
        Dim p(4) As Double
        With mTRABAJADOR
            Try
                With mPERIODO
                    If Horas > 0 Then

                        ' The cap is 5 or 10 daily bases, UMA or minimum wage per ExentoUMA,
                        ' depending on whether the period category starts with "Q". This matches
                        ' the caller's weekly cap.
                        SMG = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim horas_to_suel As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        Dim MontoExentoDobles As Double = SMG * horas_to_suel

                        ' Double pay is the daily wage over 8 hours, times 2, per hour:
                        ' SueldoDiario 400 and 10 hours give 1000.
                        p(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' A wage at or below the minimum wage makes the whole pay exempt with
                        ' nothing taxable. This test uses the minimum wage even when the cap is
                        ' UMA-based.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            p(1) = p(0)
                            p(3) = p(0)
                        Else
                            ' Above the minimum wage, half the pay is exempt up to the cap and the
                            ' rest is taxable. With a cap of 500, pay 1000 splits 500/500 and pay
                            ' 1400 splits 500/900.
                            If p(0) / 2 <= MontoExentoDobles Then
                                p(1) = p(0) / 2
                                p(2) = p(0) / 2
                                p(3) = p(0) / 2
                            Else
                                p(1) = MontoExentoDobles
                                p(2) = p(0) - MontoExentoDobles
                                p(3) = MontoExentoDobles
                            End If
                        End If

                        ' The exempt part is then limited by what the week already used. With cap
                        ' 500, AcumEx 200 and an exempt 500, p(1) drops to 300 (never below 0) and
                        ' p(3) becomes the full cap. Otherwise p(3) is AcumEx plus this exempt
                        ' part. p(2) is not changed by this step.
                        If AcumEx + p(3) > MontoExentoDobles Then
                            p(1) = MontoExentoDobles - AcumEx
                            If p(1) < 0 Then p(1) = 0
                            p(3) = MontoExentoDobles
                        Else
                            p(3) = AcumEx + p(3)
                        End If
                    End If
                End With

                Return p

            Catch ex As System.Exception
                ' As with triples, the function then returns Nothing.
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Fixed-hours pay uses the same result slots as doubles. It is priced at the daily wage over
    ''' 7, times 2, per hour, with a cap of 5 daily bases whatever the period category, and with no
    ''' adjustment for AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal Horas As Double,
                                        ByVal MontoAnterior As Double,
                                        ByVal nExentos As Integer,
                                        ByVal AcumEx As Double,
                                        ByVal ExentoUMA As Boolean) As Double()


        Dim SMG As Double
        Dim p(4) As Double
        With mTRABAJADOR
            Try
                With mPERIODO

                    If Horas > 0 Then


                        SMG = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoExentoFijos As Double = SMG * 5


                        ' SueldoDiario 350 and 3 hours give 50 × 2 × 3 = 300. Above the minimum
                        ' wage, half of that (150) is exempt and 150 taxable.
                        p(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                        ' p(3) equals p(1) in every path, so the caller adding p(1) to AcumEx adds
                        ' the same figure as p(3).
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            p(1) = p(0)
                            p(3) = p(0)
                        Else
                            If p(0) / 2 <= MontoExentoFijos Then
                                p(1) = p(0) / 2
                                p(2) = p(0) / 2
                                p(3) = p(0) / 2
                            Else
                                p(1) = MontoExentoFijos
                                p(2) = p(0) - MontoExentoFijos
                                p(3) = MontoExentoFijos
                            End If
                        End If

                    End If

                End With
                Return p

            Catch ex As System.Exception
                ' The message names the helper; the function then returns Nothing.
                MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            End Try
        End With
    End Function
#End Region

End Class
