' Computes the concept amounts of one worker's settlement by running formula methods in a fixed
' order over one shared CLS_COLLECTION_CONCEPTOS instance. The sequence covers day counts, then
' the p_ items, then d_ items and provisions. ProcesarCalculoFiniquito is the entry point, and it
' mixes the formulas defined here with inherited ones. Methods pass results to one another only
' through items of that collection, the annual and saldos collections, mFINIQUITO and gPARAMS02.
' Each method therefore sees only what earlier calls have already written. Several p_ methods add
' their Gravado share straight to the running PGR1 item before the totals are built, and several
' read items such as DVAC, EX10, 42, 45 or 56 that only an earlier step fills.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Data

''' <summary>
''' Settlement formulas layered on CLS_IXNOMEX_507. Each method reads and writes items of the
''' concept collection by key. Where a split is set, Gravado is always Total minus Exento. A
''' Capturado item, or in some methods a non-zero capture field, takes user values from Cap1 to Cap3
''' instead of calculating. Every method catches its own exceptions and shows them in a message box,
''' so later steps carry on with whatever values were left.
''' </summary>
Public Class CLS_IXNOMEX_507_fin
    Inherits CLS_IXNOMEX_507

    Private OPERACION As String

#Region "FORMULAS PARA CALCULO DE INDEMNIZACION"
    ''' <summary>
    ''' Recomputes items 10 and 11, and items 17 and 18 when they are captured, from the user's Cap1
    ''' or Cap2. It then splits 10, 17 and 18 into Exento and Gravado against one shared limit. The
    ''' limit is used up in call order: 10 first, then 17 from what EX10 left, then 18 from what
    ''' EX10 and EX17 left, so the three sections must keep this order. Item 11 is never exempt.
    ''' Each Gravado share is added to PGR1, so calling this method twice in one run adds it twice.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim PERIODO As CLS_PERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Only 10, 11, EX10 and EX17 are cleared here. An uncaptured 10 or 11 ends with Total
            ' 0, and EX10 and EX17 start at 0, so the room left for 17 and 18 counts only the
            ' sections that actually ran. Items 17, 18 and EX18 keep their prior values until
            ' their own sections run.
            CONCEPTOS.item("10").Total = 0
            CONCEPTOS.item("11").Total = 0
            CONCEPTOS.item("EX10").Total = 0
            CONCEPTOS.item("EX17").Total = 0

            ' F_EXT doubles the exempt limit for all three items when Cap1 of item 10 is 9 or
            ' more; for example Cap1 = 6 gives 1 and Cap1 = 10 gives 2. When item 10 was captured
            ' as an amount in Cap2, its Cap1 is 0 and the factor is 1.
            Dim F_EXT As Integer = IIf(CONCEPTOS.Item("10").Cap1 < 9, 1, 2)

            If CONCEPTOS.item("10").Capturado = True Then
                ' Cap1 is taken as hours at double the hourly rate SueldoDiario / 8, so
                ' SueldoDiario 400 and Cap1 6 give 400 / 8 * 2 * 6 = 600. The two rules exclude
                ' each other. When Cap1 and Cap2 are both set, or both 0, Total keeps the 0
                ' written above.
                If CONCEPTOS.item("10").Cap1 <> 0 And CONCEPTOS.item("10").Cap2 = 0 Then _
                 CONCEPTOS.item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * (CONCEPTOS.item("10").Cap1)
                If CONCEPTOS.item("10").Cap1 = 0 And CONCEPTOS.item("10").Cap2 <> 0 Then _
                 CONCEPTOS.item("10").Total = CONCEPTOS.item("10").Cap2

                Dim MontoEX As Double
                ' The base is UMA_Diario when the item's Exento_UMA flag is set, otherwise
                ' SalarioMinimoDf. Items 17 and 18 pick their own base the same way, so the three
                ' limits can differ.
                MontoEX = IIf(CONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The limit is five days of the base times F_EXT: a base of 100 gives 500 with
                ' F_EXT 1 and 1000 with F_EXT 2.
                Dim MontoExentoFinal As Double = (MontoEX * 5) * F_EXT
                ' A SueldoDiario no higher than SalarioMinimoDf makes the whole amount exempt,
                ' with nothing added to PGR1. This test always uses SalarioMinimoDf, even when the
                ' limit itself is based on UMA_Diario.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX10").Total = CONCEPTOS.item("10").Total
                    CONCEPTOS.item("10").Exento = CONCEPTOS.item("10").Total
                    CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                Else
                    ' Otherwise half of Total is exempt, up to the limit. With a limit of 500,
                    ' Total 600 gives Exento 300, Gravado 300 and PGR1 +300. Total 1200 has a half
                    ' of 600, above 500, so Exento is 500, Gravado 700 and PGR1 +700.
                    If CONCEPTOS.item("10").Total / 2 <= MontoExentoFinal Then
                        CONCEPTOS.item("EX10").Total = CONCEPTOS.item("10").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("10").Total / 2
                        CONCEPTOS.item("10").Exento = CONCEPTOS.item("10").Total / 2
                        CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                    Else
                        CONCEPTOS.item("EX10").Total = MontoExentoFinal
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("10").Total - MontoExentoFinal
                        CONCEPTOS.item("10").Exento = MontoExentoFinal
                        CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                    End If
                End If
            End If

            If CONCEPTOS.item("11").Capturado = True Then
                ' Item 11 uses triple the hourly rate from Cap1 only, with no Cap2 alternative and
                ' no exempt part, so its full Total goes to PGR1. Two hours at SueldoDiario 400
                ' give 400 / 8 * 3 * 2 = 300.
                CONCEPTOS.item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * (CONCEPTOS.item("11").Cap1)
                CONCEPTOS("PGR1").Total += CONCEPTOS.item("11").Total
                CONCEPTOS.item("11").Exento = 0
                CONCEPTOS.item("11").Gravado = CONCEPTOS.item("11").Total - CONCEPTOS.item("11").Exento
            End If

            If CONCEPTOS.item("17").Capturado = True Then

                ' Unlike item 10, Cap1 here multiplies the full SueldoDiario by 2, so it counts
                ' days rather than hours: one day at 400 gives 800.
                If CONCEPTOS.item("17").Cap1 <> 0 And CONCEPTOS.item("17").Cap2 = 0 Then _
                 CONCEPTOS.item("17").Total = TRABAJADOR.SueldoDiario * 2 * (CONCEPTOS.item("17").Cap1)
                If CONCEPTOS.item("17").Cap1 = 0 And CONCEPTOS.item("17").Cap2 <> 0 Then _
                 CONCEPTOS.item("17").Total = CONCEPTOS.item("17").Cap2
                Dim MontoEX As Double
                MontoEX = IIf(CONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MontoExentoFinal As Double = (MontoEX * 5) * F_EXT
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX17").Total = CONCEPTOS.item("17").Total
                    CONCEPTOS.item("17").Exento = CONCEPTOS.item("17").Total
                    CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                Else
                    ' Item 17 may only use the room that EX10 left under its own limit. With a
                    ' limit of 500, EX10 300 and Total 800, half of Total plus EX10 is 700, which
                    ' is above 500. EX17 and Exento therefore become 200, Gravado 600, and PGR1
                    ' grows by 600.
                    If CONCEPTOS.item("17").Total / 2 + CONCEPTOS.item("EX10").Total <= MontoExentoFinal Then
                        CONCEPTOS.item("EX17").Total = CONCEPTOS.item("17").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("17").Total / 2
                        CONCEPTOS.item("17").Exento = CONCEPTOS.item("17").Total / 2
                        CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                    Else
                        ' In this branch EX17 holds the remaining room rather than half of Total,
                        ' and PGR1 receives everything above it.
                        CONCEPTOS.item("EX17").Total = (MontoExentoFinal) - CONCEPTOS.item("EX10").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("17").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS.item("17").Exento = (MontoExentoFinal) - CONCEPTOS.item("EX10").Total
                        CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                    End If
                End If
            End If

            If CONCEPTOS.item("18").Capturado = True Then
                ' Item 18 uses the same day-based formula as item 17. When neither the Cap1-only
                ' nor the Cap2-only rule applies, Total keeps whatever value 18 already had, since
                ' 18 is not cleared at the start.
                If CONCEPTOS.item("18").Cap1 <> 0 And CONCEPTOS.item("18").Cap2 = 0 Then _
                 CONCEPTOS.item("18").Total = TRABAJADOR.SueldoDiario * 2 * (CONCEPTOS.item("18").Cap1)
                If CONCEPTOS.item("18").Cap1 = 0 And CONCEPTOS.item("18").Cap2 <> 0 Then _
                 CONCEPTOS.item("18").Total = CONCEPTOS.item("18").Cap2

                Dim MontoEX As Double
                MontoEX = IIf(CONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MontoExentoFinal As Double = (MontoEX * 5) * F_EXT
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX18").Total = CONCEPTOS.item("18").Total
                    CONCEPTOS.item("18").Exento = CONCEPTOS.item("18").Total
                    CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                Else
                    ' Item 18 competes for the limit with both EX10 and EX17, so it only gets what
                    ' the two earlier sections left. With a limit of 500, EX10 300 and EX17 200,
                    ' nothing is left: EX18 and Exento are 0, and all of 18's Total is Gravado and
                    ' goes to PGR1.
                    If CONCEPTOS.item("18").Total / 2 + CONCEPTOS.item("EX10").Total + CONCEPTOS.item("EX17").Total <= MontoExentoFinal Then
                        CONCEPTOS.item("EX18").Total = CONCEPTOS.item("18").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("18").Total / 2
                        CONCEPTOS.item("18").Exento = CONCEPTOS.item("18").Total / 2
                        CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                    Else
                        CONCEPTOS.item("EX18").Total = (MontoExentoFinal) - CONCEPTOS.item("EX10").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("18").Total - CONCEPTOS.item("EX18").Total
                        CONCEPTOS.item("18").Exento = MontoExentoFinal - CONCEPTOS.item("EX10").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 19 from a day count in Cap2 or Cap1, priced at SueldoDiario times
    ''' gPARAMS02.PrimaDominical. The exempt limit is one base per counted day. Cap2 wins when both
    ''' are set, and it skips the worker exclusion checks that only the Cap1 path applies. When Cap1
    ''' and Cap2 are both 0, nothing past the first test runs, even if Capturado is set, so Total
    ''' and EX19 are left untouched.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MontoExento As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("19").Cap1 <> 0 Or CONCEPTOS.item("19").Cap2 <> 0 Or CONCEPTOS.item("19").Capturado = True Then
                If CONCEPTOS.item("19").Cap2 <> 0 Then
                    ' Example: SueldoDiario 400, PrimaDominical 0.25 and Cap2 2 give Total 200. A
                    ' base of 100 sets the limit at 200; Total is not above it, so all 200 is
                    ' exempt. A base of 80 sets the limit at 160, so Exento is 160, Gravado 40 and
                    ' PGR1 +40.
                    CONCEPTOS.item("19").Total = CONCEPTOS.item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    MontoExento = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS.item("19").Total > (MontoExento * CONCEPTOS.item("19").Cap2) Then
                        CONCEPTOS.item("EX19").Total = MontoExento * CONCEPTOS.item("19").Cap2
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("19").Total - (MontoExento * CONCEPTOS.item("19").Cap2)
                        CONCEPTOS.item("19").Exento = MontoExento * CONCEPTOS.item("19").Cap2
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    Else
                        CONCEPTOS.item("EX19").Total = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Exento = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    End If
                ElseIf CONCEPTOS.item("19").Cap1 <> 0 Then

                    ' InStr tests whether the trimmed worker type appears anywhere inside the
                    ' parameter string, so the exclusion lists work by substring match, not by
                    ' exact entries. A match clears Capturado and leaves at once, keeping Total,
                    ' EX19, Exento and Gravado as they were before the call.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        Exit Function
                    End If
                    ' The same substring test is repeated for the department key and then for the
                    ' position key.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose Descanso1 or Descanso2 is DOMINGO is also excluded, but only
                    ' on the Cap1 path.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS.item("19").Capturado = False
                        Exit Function
                    End If

                    CONCEPTOS.item("19").Total = CONCEPTOS.item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    MontoExento = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS.item("19").Total > (MontoExento * CONCEPTOS.item("19").Cap1) Then
                        CONCEPTOS.item("EX19").Total = MontoExento * CONCEPTOS.item("19").Cap1
                        CONCEPTOS("PGR1").Total += CONCEPTOS.item("19").Total - (MontoExento * CONCEPTOS.item("19").Cap1)
                        CONCEPTOS.item("19").Exento = MontoExento * CONCEPTOS.item("19").Cap1
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    Else
                        CONCEPTOS.item("EX19").Total = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Exento = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 20A and its day count in Cap1, then copies that count to DVAC. Unless item 21
    ''' already has user values, it also seeds item 21's Cap1 and Capturado from that count. A
    ''' captured 20A uses Cap1 days at SueldoDiario or, when Cap1 is 0, the amount in Cap2.
    ''' Otherwise settlement key F09 reads the days from FactoresDiferentes by whole years between
    ''' FechaIngreso and FechaBaja. Any other key prorates PrestacionVacaciones over the days since
    ''' the last anniversary. This method must run before p_21_PRIMA_VACACIONAL_FIN_, whose route
    ''' depends on the seeding done here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS

        Try

            If CONCEPTOS.item("20A").Capturado Then
                If CONCEPTOS.item("20A").Cap1 <> 0 Then CONCEPTOS.item("20A").Total = CONCEPTOS.item("20A").Cap1 * TRABAJADOR.SueldoDiario Else CONCEPTOS.item("20A").Total = CONCEPTOS.item("20A").Cap2
                ' A captured amount is wholly Gravado and is added to PGR1. Item 21 keeps the
                ' user's values and is seeded below only when its Cap1, Cap3 and Capturado are all
                ' empty.
                CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("20A").Total
                CONCEPTOS.item("20A").Exento = 0
                CONCEPTOS.item("20A").Gravado = CONCEPTOS.item("20A").Total - CONCEPTOS.item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'Proporción para vac cuando cambia su salario integrado
                    mCONCEPTOS.item("21").Cap1 = 0
                    mCONCEPTOS.item("21").Capturado = False

                    Dim CantVac As Double = 0
                    Dim DiasV As Integer = 0
                    Dim fechaAniversario As Date
                    Dim VacacionesProporcion As Double = 0

                    ' The last anniversary of FechaIngreso comes from the inherited
                    ' fnUltimoAniversario. When FechaBaja falls before it, counting starts one
                    ' year earlier.
                    fechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    'SI la fecha de baja es menor al ultimo aniversario aplicamos -1 año
                    If mFINIQUITO.FechaBaja < fechaAniversario Then fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)

                    'dias laborados
                    DiasV = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1
                    'Factor de vacaciones por año
                    CantVac = TRABAJADOR.PrestacionVacaciones / 365

                    ' Days are counted inclusively and prorated at PrestacionVacaciones / 365 per
                    ' day. From an anniversary on 1 March to a FechaBaja on 30 March is 30 days.
                    ' With an entitlement of 12, FactorVac is 12 / 365 * 30 ≈ 0.986 days, worth
                    ' about 394.52 at SueldoDiario 400.
                    Dim FactorVac As Double = VacacionesProporcion
                    FactorVac += CantVac * DiasV
                    Dim VacPropon As Double = FactorVac * TRABAJADOR.SueldoDiario
                    'Calculo de prima vacacional
                    Dim PrimaVac As Double = (VacPropon + CONCEPTOS.item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count, and that is the value DVAC and item 21
                    ' receive below.
                    CONCEPTOS.item("20A").Cap1 = FactorVac                                          'Dias
                    CONCEPTOS.item("20A").Total = VacPropon
                    ' Only this branch adds 20A to PGR1; the F09 branch sets Total, Exento and
                    ' Gravado without touching PGR1.
                    CONCEPTOS.item("PGR1").Total += VacPropon
                    CONCEPTOS.item("20A").Exento = 0
                    CONCEPTOS.item("20A").Gravado = CONCEPTOS.item("20A").Total - CONCEPTOS.item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS.item("21").Cap1 = 0
                    mCONCEPTOS.item("21").Capturado = False

                    Dim DiasV As Integer = 0
                    Dim VacPropon As Double = 0
                    Dim Anios2 As Integer = 0

                    ' Whole years are the inclusive day count integer-divided by 365, with a
                    ' minimum of 1: 800 days give 2 years and 200 days give 1.
                    DiasV = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anios2 = DiasV \ 365

                    Anios2 = Decimal.Truncate(Anios2)

                    Anios2 = IIf(Anios2 <= 0, 1, Anios2)

                    VacPropon = 0

                    Dim data_dif As DataTable
                    Dim row_dif As DataRow

                    ' FactoresDiferentes is called with the company key, the literals SAE and SA,
                    ' and the year count. VACACIONES_DIF in the first row gives the day count,
                    ' which is 0 when the value is null or no table comes back. A returned table
                    ' with no rows raises on Rows(0), and the catch then skips the DVAC and item
                    ' 21 updates.
                    data_dif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anios2)

                    If Not data_dif Is Nothing Then
                        row_dif = data_dif.Rows(0)
                        VacPropon = IIf(Not IsDBNull(row_dif("VACACIONES_DIF")), row_dif("VACACIONES_DIF"), 0)
                    End If

                    CONCEPTOS.item("20A").Cap1 = VacPropon                                          'Dias
                    CONCEPTOS.item("20A").Total = VacPropon * TRABAJADOR.SueldoDiario
                    CONCEPTOS.item("20A").Exento = 0
                    CONCEPTOS.item("20A").Gravado = CONCEPTOS.item("20A").Total - CONCEPTOS.item("20A").Exento
                End If

            End If

            ' DVAC receives 20A's Cap1 on every path. A 20A captured only as an amount in Cap2
            ' therefore passes whatever its Cap1 holds.
            mCONCEPTOS.item("DVAC").Total = CONCEPTOS.item("20A").Cap1

            ' Item 21 is seeded only when the user gave it no Cap3, no Cap1 and no Capturado flag.
            ' Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ send it to the captured routine
            ' with these days.
            If mCONCEPTOS.item("21").Cap3 = 0 And mCONCEPTOS.item("21").Capturado = False Then
                If mCONCEPTOS.item("21").Cap1 = 0 And mCONCEPTOS.item("21").Capturado = False Then
                    mCONCEPTOS.item("21").Cap1 = CONCEPTOS.item("20A").Cap1
                    mCONCEPTOS.item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 20B as a day balance times SueldoDiario. All of it is Gravado, and none of it is
    ''' added to PGR1. A captured item keeps only Cap1, converted to Integer; Cap2 and Cap3 are
    ''' reset to 0 by the writes at the end. Otherwise, when PagaVac is SI, the first
    ''' gdtVACACIONESSALDOS row for the worker supplies SALDO, PRESTACION and DURACION. With no such
    ''' row, or with PagaVac not SI, all three and the Total end as 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            Dim rows() As DataRow

            Dim Saldo As Integer = 0
            Dim Prestacion As Integer = 0
            Dim Duracion As Integer = 0

            If CONCEPTOS.item("20B").Capturado = True Then

                Saldo = CONCEPTOS.item("20B").Cap1

            Else
                If mFINIQUITO.PagaVac = "SI" Then

                    ' Single quotes in the worker key are doubled so the key stays one string
                    ' literal inside the DataTable filter expression.
                    rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")

                    If rows.Length > 0 Then
                        Saldo = rows(0).Item("SALDO")
                        Prestacion = rows(0).Item("PRESTACION")
                        Duracion = rows(0).Item("DURACION")

                        CONCEPTOS.item("20B").Cap1 = Saldo
                        CONCEPTOS.item("20B").Cap2 = Prestacion
                        CONCEPTOS.item("20B").Cap3 = Duracion
                    End If

                End If
            End If

            ' These writes run on every path, so Cap1 to Cap3 always show the values the Total was
            ' built from. A balance of 6 days at SueldoDiario 400 gives 2400.
            CONCEPTOS.item("20B").Cap1 = Saldo
            CONCEPTOS.item("20B").Cap2 = Prestacion
            CONCEPTOS.item("20B").Cap3 = Duracion
            CONCEPTOS.item("20B").Total = Saldo * TRABAJADOR.SueldoDiario

            CONCEPTOS.item("20B").Exento = 0
            CONCEPTOS.item("20B").Gravado = CONCEPTOS.item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the inherited captured and proportional routines for item 21; Capturado or a
    ''' non-zero Cap3 selects the captured one. When p_20A_VacacionesProporcion has seeded item 21's
    ''' Cap1 from the day count, it has also set Capturado, so this method then takes the captured
    ''' route.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TOTALPRIMA As Double

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES
            If CONCEPTOS.item("21").Capturado = True Or CONCEPTOS.item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 30 and splits it against an annual exempt limit. A captured item uses Cap1, else
    ''' Cap2, directly as the amount, and 0 when both are empty. Otherwise settlement key F09 reads
    ''' the days from FactoresDiferentes by whole years. Any other key prorates PrestacionAguinaldo
    ''' over the days in FechaBaja's year, less the counted absences. The split runs on every path,
    ''' and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim dtAusentismos As DataTable
        Dim RowsAusentismos() As DataRow
        Dim Filter As String
        Dim DiasA As Integer
        Dim DiasAusentisCalc As Integer

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If CONCEPTOS.item("30").Capturado Then
                If CONCEPTOS.item("30").Cap1 <> 0 Then CONCEPTOS.item("30").Total = CONCEPTOS.item("30").Cap1 Else If CONCEPTOS.item("30").Cap2 <> 0 Then CONCEPTOS.item("30").Total = CONCEPTOS.item("30").Cap2 Else CONCEPTOS.item("30").Total = 0
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim fecha As Date

                    ' Counting starts on 1 January of the year of FechaBaja.
                    fecha = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    ' A worker who joined on or after 1 January of that year counts from
                    ' FechaIngreso instead.
                    If mFINIQUITO.FechaIngreso >= fecha Then
                        fecha = mFINIQUITO.FechaIngreso
                    End If

                    dtAusentismos = TRABAJADOR.GetAusentismos

                    If Not dtAusentismos Is Nothing Then

                        ' The # delimiters with MM/dd/yyyy form DataTable date literals. Every row
                        ' of type F, P, X or S dated inside the range counts as one absent day.
                        ' When GetAusentismos returns Nothing, DiasA stays 0.
                        Filter = "(fecha_ausentismo>=#" & Format(fecha, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('F','P','X','S'))"

                        RowsAusentismos = dtAusentismos.Select(Filter)

                        DiasA = RowsAusentismos.Length
                    End If

                    ' Example: counting from 1 January to 31 March of a non-leap year gives 90
                    ' days, and 4 absences leave 86. With PrestacionAguinaldo 15 the days are 15 /
                    ' 365 * 86 ≈ 3.534, worth about 1413.70 at SueldoDiario 400.
                    Dim DiasAgui As Integer = DateDiff(DateInterval.Day, fecha, mFINIQUITO.FechaBaja) + 1
                    DiasAgui = DiasAgui - DiasA

                    Dim CantAgui As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim FactorAgui As Integer = DiasAgui
                    Dim Agui As Double = CantAgui * FactorAgui * TRABAJADOR.SueldoDiario

                    ' Cap1 stores the fractional day count; FactorAgui is the whole number of days
                    ' it was built from.
                    CONCEPTOS.item("30").Cap1 = CantAgui * FactorAgui
                    CONCEPTOS.item("30").Total = Agui

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim DiasAgui As Integer = 0
                    Dim Anios As Integer = 0

                    ' Years follow the same rule as in p_20A_VacacionesProporcion: inclusive days
                    ' integer-divided by 365, with a minimum of 1. The AGUINALDO_DIF value is
                    ' converted into the Integer DiasAgui, so a fractional table value is rounded.
                    DiasAgui = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anios = DiasAgui \ 365
                    Anios = Decimal.Truncate(Anios)
                    Anios = IIf(Anios <= 0, 1, Anios)
                    DiasAgui = 0

                    Dim data_dif As DataTable
                    Dim row_dif As DataRow

                    data_dif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anios)

                    If Not data_dif Is Nothing Then
                        row_dif = data_dif.Rows(0)
                        DiasAgui = IIf(Not IsDBNull(row_dif("AGUINALDO_DIF")), row_dif("AGUINALDO_DIF"), 0)
                    End If

                    CONCEPTOS.item("30").Cap1 = DiasAgui
                    CONCEPTOS.item("30").Total = DiasAgui * TRABAJADOR.SueldoDiario
                End If

            End If

            'EXENTO

            Dim total_1 As Double = 0

            ' The exempt limit is 30 days of the base chosen by Exento_UMA, less the exempt amount
            ' already accumulated in EX30 of the annual collection, floored at 0. A base of 100
            ' with 1000 accumulated leaves a limit of 2000. A Total of 2500 then gives EX30 and
            ' Exento of 2000 and Gravado of 500.
            total_1 = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            total_1 -= mANUALES("EX30").AcumuladoAnual

            total_1 = IIf(total_1 < 0, 0, total_1)

            ' When Total equals a positive limit exactly, none of the three branches matches, so
            ' EX30, Exento and Gravado keep the values they had before this call.
            If CONCEPTOS.item("30").Total > total_1 And total_1 > 0 Then
                CONCEPTOS.item("EX30").Total = total_1
                CONCEPTOS.item("30").Exento = total_1
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            ElseIf CONCEPTOS.item("30").Total < total_1 And total_1 > 0 Then
                CONCEPTOS.item("EX30").Total = CONCEPTOS.item("30").Total
                CONCEPTOS.item("30").Exento = CONCEPTOS.item("30").Total
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            ElseIf total_1 = 0 Then
                CONCEPTOS.item("EX30").Total = 0
                CONCEPTOS.item("30").Exento = 0
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 32's day count in Cap1 and its Total; Exento and Gravado are not written here.
    ''' Except under settlement key F05, a captured item uses Cap1 days at SueldoDiario, else Cap2
    ''' or Cap3 as the amount, else 0. Otherwise the first non-zero settlement field decides,
    ''' checked in the order AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias,
    ''' AntiguedadDias. When all four are 0, the item is left as it was. Under F05 the captured path
    ''' is never taken, and Cap3 of item 32 replaces SueldoDiario as the daily rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim C32 As CLS_CONCEPTO
            C32 = mCONCEPTOS.Item("32")
            If C32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If C32.Cap1 <> 0 Then C32.Total = C32.Cap1 * mTRABAJADOR.SueldoDiario Else If C32.Cap2 <> 0 Then C32.Total = C32.Cap2 Else If C32.Cap3 <> 0 Then C32.Total = C32.Cap3 Else C32.Total = 0
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is shown as equivalent days: AntiguedadMonto 12000 at
                        ' SueldoDiario 400 gives Cap1 30.
                        C32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        C32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' IndemnizacionMeses is converted at 30 days per month. Example: 3 months
                        ' give 90 days, which at 400 is 36000.
                        C32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        C32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        C32.Cap1 = mFINIQUITO.IndeminizacionDias
                        C32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        C32.Cap1 = mFINIQUITO.AntiguedadDias
                        C32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Under F05, Cap3 must already hold the daily rate: Cap3 500 with
                    ' IndeminizacionDias 90 gives Cap1 90 and Total 45000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        C32.Cap1 = mFINIQUITO.AntiguedadMonto / C32.Cap3
                        C32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        C32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        C32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * C32.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        C32.Cap1 = mFINIQUITO.IndeminizacionDias
                        C32.Total = mFINIQUITO.IndeminizacionDias * C32.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        C32.Cap1 = mFINIQUITO.AntiguedadDias
                        C32.Total = mFINIQUITO.AntiguedadDias * C32.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 32A, all of it Gravado. The factor DiasIndemn comes from Cap1 when captured, with
    ''' Total taken from Cap2; otherwise it comes from AntiguedadDias / 365. The recalculation below
    ''' runs only when the factor is positive and either the key is F03 or the worker's Antiguedad
    ''' is at least 15. When it runs, it replaces even a captured Total. In every other case an
    ''' uncaptured Total keeps its earlier value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Base As Double

            CONCEPTOS = mCONCEPTOS

            Base = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasIndemn As Double

            If mCONCEPTOS("32A").Capturado Then
                DiasIndemn = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                DiasIndemn = mFINIQUITO.AntiguedadDias
                DiasIndemn = DiasIndemn / 365
                ' A fractional part of 0.49 or more rounds the years up, while a smaller one keeps
                ' the fraction. For example, 2010 days give 5.507, which becomes 6, and 1900 days
                ' stay at 5.2055.
                If DiasIndemn - CDbl(Decimal.Truncate(DiasIndemn)) >= 0.49 Then
                    DiasIndemn = Decimal.Truncate(DiasIndemn) + 1
                Else
                    DiasIndemn = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If DiasIndemn > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes the factor times the worker's Antiguedad times 365, and Total
                    ' is that many days at SueldoDiario. The second test repeats the same formula,
                    ' so meeting both conditions gives the same result.
                    mCONCEPTOS("32A").Cap1 = DiasIndemn * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = DiasIndemn * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 32B is set, from Cap1. Otherwise its Total is left unchanged, and Exento and
    ''' Gravado are never written here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("32B").Capturado Then

                CONCEPTOS.item("32B").Total = CONCEPTOS.item("32B").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 33 with a daily rate capped at twice the base chosen by AplicaUma; SueldoDiario is
    ''' used only when it does not exceed that cap. A captured Cap1 is a day count at that rate, and
    ''' a captured Cap2 is an amount. An uncaptured item is calculated only for settlement key F03
    ''' or a worker Antiguedad of at least 15; otherwise Total stays as it was. Exento and Gravado
    ''' are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Base As Double
            Base = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Antiguedad As Double

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > Base * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (Base * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' The settlement's Antiguedad is rounded to whole years, going up from a
                    ' fraction of 0.49, so 7.5 becomes 8 and 7.3 becomes 7. Unlike in
                    ' p_32A_INDEMNIZACION_20_DIAS_AÑO_, a smaller fraction is dropped rather than
                    ' kept.
                    If Antiguedad - CDbl(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    ' Total is rate times PrimaAntiguedad times years. SueldoDiario 400 against a
                    ' base of 100 is capped at 200, so PrimaAntiguedad 12 over 8 years gives 200 *
                    ' 12 * 8 = 19200. Cap1 shows PrimaAntiguedad, not the years.
                    If mTRABAJADOR.SueldoDiario > Base * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (Base * 2 * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    End If

                End If
                ' This block applies the same formula, so when both conditions hold it recomputes
                ' the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - CDbl(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > Base * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (Base * 2 * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Antiguedad
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Otherwise Total is whatever the item holds when
    ''' this runs; in the settlement sequence that is after p_40_PremioPuntualidad. Either way the
    ''' whole Total is Gravado and is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR


            If CONCEPTOS.item("40B").Capturado = True Then
                CONCEPTOS.item("40B").Total = CONCEPTOS.item("40B").Cap1
            End If

            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("40B").Total
            CONCEPTOS.item("40B").Exento = 0
            CONCEPTOS.item("40B").Gravado = CONCEPTOS.item("40B").Total - CONCEPTOS.item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41A takes Cap2 when non-zero, else Cap1, and copies the amount into item 53E.
    ''' Captured or not, its whole Total is Gravado and is added to PGR1, so an uncaptured 41A adds
    ''' whatever Total it already holds.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.item("41A").Capturado = True Then
                If CONCEPTOS.item("41A").Cap2 <> 0 Then CONCEPTOS.item("41A").Total = CONCEPTOS.item("41A").Cap2 Else CONCEPTOS.item("41A").Total = CONCEPTOS.item("41A").Cap1
                CONCEPTOS.item("53E").Total = CONCEPTOS.item("41A").Total
            End If

            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("41A").Total
            CONCEPTOS.item("41A").Exento = 0
            CONCEPTOS.item("41A").Gravado = CONCEPTOS.item("41A").Total - CONCEPTOS.item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C is Cap1 days at SueldoDiario, and the same amount replaces item 40B's Total
    ''' with an all-Gravado split. For example, Cap1 2 at 400 sets both 41C and 40B to 800.
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already run in the sequence, so PGR1 grows here only by
    ''' 41C's Total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.item("41C").Capturado = True Then
                CONCEPTOS.item("41C").Total = CONCEPTOS.item("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS.item("40B").Total = CONCEPTOS.item("41C").Total
                CONCEPTOS.item("40B").Exento = 0
                CONCEPTOS.item("40B").Gravado = CONCEPTOS.item("40B").Total - CONCEPTOS.item("40B").Exento
            End If

            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("41C").Total
            CONCEPTOS.item("41C").Exento = 0
            CONCEPTOS.item("41C").Gravado = CONCEPTOS.item("41C").Total - CONCEPTOS.item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 44 as wholly exempt and assigns its Exento to EX44. A captured item uses the first
    ''' non-zero of Cap1 to Cap3. Otherwise the amount is the item-54 saldo, when present, plus item
    ''' 42's Total. p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 instead of assigning it, so
    ''' this method must run first for EX44 to hold both amounts.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim Concepto44 As CLS_CONCEPTO

            Concepto44 = CONCEPTOS.Item("44")
            If Concepto44.Capturado Then
                If Concepto44.Cap1 <> 0 Then
                    Concepto44.Total = Concepto44.Cap1
                ElseIf Concepto44.Cap2 <> 0 Then
                    Concepto44.Total = Concepto44.Cap2
                ElseIf Concepto44.Cap3 <> 0 Then
                    Concepto44.Total = Concepto44.Cap3
                Else
                    Concepto44.Total = 0
                End If

                Concepto44.Exento = Concepto44.Total
                CONCEPTOS.Item("EX44").Total = Concepto44.Exento
            Else
                ' When the saldo collection has no item 54, Total and Exento are not reset, and
                ' 42's Total is added to whatever they already held. A saldo of 5000 with a 42
                ' Total of 300 gives 5300.
                If mSALDOS.Item("54") IsNot Nothing Then
                    Concepto44.Total = mSALDOS.Item("54").Saldo
                    Concepto44.Exento = mSALDOS.Item("54").Saldo
                End If
                Concepto44.Total += CONCEPTOS.Item("42").Total 'EN FINIQUITO SE SUMA LO QUE APORTO
                Concepto44.Exento += CONCEPTOS.Item("42").Total 'EN FINIQUITO SE SUMA LO QUE APORTO

                CONCEPTOS.Item("EX44").Total = Concepto44.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for item 44A using the 54A saldo, again adding
    ''' item 42's Total. It accumulates into EX44 with +=, so calling it twice in one run counts its
    ''' Exento twice.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim Concepto44A As CLS_CONCEPTO

            Concepto44A = CONCEPTOS.Item("44A")
            If Concepto44A.Capturado Then
                If Concepto44A.Cap1 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap1
                ElseIf Concepto44A.Cap2 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap2
                ElseIf Concepto44A.Cap3 <> 0 Then
                    Concepto44A.Total = Concepto44A.Cap3
                Else
                    Concepto44A.Total = 0
                End If

                Concepto44A.Exento = Concepto44A.Total
                CONCEPTOS.Item("EX44").Total += Concepto44A.Exento
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    Concepto44A.Total = mSALDOS.Item("54A").Saldo
                    Concepto44A.Exento = mSALDOS.Item("54A").Saldo
                End If
                Concepto44A.Total += CONCEPTOS.Item("42").Total 'EN FINIQUITO SE SUMA LO QUE APORTO
                Concepto44A.Exento += CONCEPTOS.Item("42").Total 'EN FINIQUITO SE SUMA LO QUE APORTO

                CONCEPTOS.Item("EX44").Total += Concepto44A.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 45 and mirrors it into item 49, which holds the Exento and Gravado split. Item 45
    ''' itself gets no split, and nothing is added to PGR1. The day count comes from day items that
    ''' must already be set. d_53_VALES_DESPENSA_FIN later reads 45's Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALESYTRIMES As CLS_COLLECTION_CONCEPTOS
        Dim BASE As Double
        Dim BASE_30 As Double
        Dim DiasCobrar As Integer
        Dim MontoVales As Double
        Dim Factor As Double
        Dim VALES As Double
        Dim TotalDias As Integer
        Dim FechaDiasTrabajados As Date
        Dim FechaDiasPeriodo As Date
        Dim Filtro1 As String
        Dim RowsVigencia() As DataRow
        Dim RowsVigenciaANT() As DataRow
        Dim RowsNew() As DataRow
        Dim dTablas As DataTable
        Dim Filtro As String

        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS
            ANUALESYTRIMES = mANUALES


            Dim dVigenciaMesAnt As Double
            dVigenciaMesAnt = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            dVigenciaMesAnt += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            ' DNOM is used whenever it is non-zero; DVIG is used only when DNOM is 0. When both
            ' are 0, the count rests on SEPD and DPEND alone. For example, DVIG 10, DNOM 12, SEPD
            ' 2 and DPEND 0 give 14 days.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                TotalDias = CONCEPTOS.Item("DVIG").Total
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                TotalDias = CONCEPTOS.Item("DNOM").Total
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                TotalDias = CONCEPTOS.Item("DNOM").Total
            End If
            TotalDias += CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

            BASE = IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            BASE_30 = BASE * 30

            ' Dividing by 30 and multiplying by the days leaves the cap at one base per day: a
            ' base of 100 over 14 days gives 1400.
            BASE_30 = (BASE_30 / 30) * TotalDias

            Dim Exento As Double = 0

            CONCEPTOS.Item("45").Total = Exento

            If CONCEPTOS.Item("45").Capturado Then
                ' A captured Cap1 is the amount and is treated as entirely exempt on item 49, with
                ' no check against the cap.
                Exento = CONCEPTOS.Item("45").Cap1
                CONCEPTOS.Item("45").Total = Exento
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total
                CONCEPTOS.Item("EX49").Total = Exento
                CONCEPTOS.Item("49").Exento = Exento
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            Else
                Dim BaseSPCP As Double
                ' A worker whose type starts with S uses ValesDespensaSp as the rate; every other
                ' worker uses ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    BaseSPCP = gPARAMS02.ValesDespensaSp
                Else
                    BaseSPCP = gPARAMS02.ValesDespensaCp
                End If
                ' Example: SueldoDiario 400 over 14 days at a rate of 0.1 is 560, which is under a
                ' cap of 1400 and so fully exempt. At a rate of 0.3 it is 1680, giving Exento 1400
                ' and Gravado 280 on item 49.
                Exento = TRABAJADOR.SueldoDiario * TotalDias * BaseSPCP
                CONCEPTOS.Item("45").Total = Exento

                Dim ExentoFinal As Double = IIf(CONCEPTOS.Item("45").Total <= BASE_30, CONCEPTOS.Item("45").Total, BASE_30)

                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total
                CONCEPTOS.Item("EX49").Total = ExentoFinal
                CONCEPTOS.Item("49").Exento = ExentoFinal
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 45A only when it is captured; an uncaptured 45A stays at the 0 written at the
    ''' start. The result is all Gravado and is added to PGR1. A captured Cap2 is used as the amount
    ''' with no limit. Otherwise Cap1 is a 30-day amount prorated by this run's days and capped at
    ''' 30 days of the base, rounded to a whole number.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALESYTRIMES As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Dim TotalDiasMes As Double

            Dim DiasTrabMes As Double
            Dim DiasTrabMAcum As Double

            Dim DiasTrabTotal As Double
            Dim LimiteVales As Double

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALESYTRIMES = mANUALES
            PERIODO = mPERIODO

            CONCEPTOS("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()

            TotalDiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' This run's days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, so those items must
            ' be set first. For example, 10 + 2 + 2 + 0 - 1 + 0 = 13 days, and a Cap1 of 900 then
            ' gives 900 / 30 * 13 = 390.
            DiasTrabMes = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            DiasTrabMes -= CONCEPTOS.Item("DAUS").Total
            DiasTrabMes += CONCEPTOS.Item("DIASO").Total

            DiasTrabMAcum = ANUALESYTRIMES.Item("DVIG").AcumuladoMensual + ANUALESYTRIMES.Item("DVAC").AcumuladoMensual + ANUALESYTRIMES.Item("SEPD").AcumuladoMensual + ANUALESYTRIMES.Item("DPEND").AcumuladoMensual
            DiasTrabMAcum -= ANUALESYTRIMES.Item("DAUS").AcumuladoMensual
            DiasTrabMAcum += ANUALESYTRIMES.Item("DIASO").AcumuladoMensual

            DiasTrabTotal = DiasTrabMes + DiasTrabMAcum

            Dim BaseComp As Double
            BaseComp = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' A base of 100 gives a limit of 3000. Math.Round with no mode rounds a half to the
            ' even whole number.
            LimiteVales = BaseComp * 30
            LimiteVales = Math.Round(LimiteVales, 0)

            If CONCEPTOS.Item("45A").Capturado Then
                If CONCEPTOS.Item("45A").Cap2 <> 0 Then
                    CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap2
                Else
                    CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap1 / 30 * DiasTrabMes

                    If CONCEPTOS.Item("45A").Total > LimiteVales Then
                        CONCEPTOS.Item("45A").Total = LimiteVales
                    End If

                End If
            Else
            End If

            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("45A").Total
            CONCEPTOS.item("45A").Exento = 0
            CONCEPTOS.item("45A").Gravado = CONCEPTOS.item("45A").Total - CONCEPTOS.item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 49Y takes the first non-zero of Cap1 to Cap3, or 0. Otherwise its Total becomes
    ''' the item-64 saldo when one exists and is left unchanged when not. No Exento or Gravado is
    ''' written.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto49Y As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Concepto49Y = mCONCEPTOS.Item("49Y")

            CONCEPTOS = mCONCEPTOS

            If Concepto49Y.Capturado Then
                If Concepto49Y.Cap1 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap1
                ElseIf Concepto49Y.Cap2 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap2
                ElseIf Concepto49Y.Cap3 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap3
                Else
                    Concepto49Y.Total = 0
                End If
            Else
                If mSALDOS.Item("64") IsNot Nothing Then
                    Concepto49Y.Total = mSALDOS.Item("64").Saldo 'regresos prestamos al total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 49Z is set, from the first non-zero of Cap1 to Cap3, or 0 when all are
    ''' empty; an uncaptured item keeps its Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto49Z As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Concepto49Z = mCONCEPTOS.Item("49Z")

            CONCEPTOS = mCONCEPTOS

            If Concepto49Z.Capturado Then
                If Concepto49Z.Cap1 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap1
                ElseIf Concepto49Z.Cap2 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap2
                ElseIf Concepto49Z.Cap3 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap3
                Else
                    Concepto49Z.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#Region "ISPT"
    ''' <summary>
    ''' Hands the whole calculation to the inherited CalculaISRFiniquitoIncisoC together with the
    ''' settlement's AplicaPagoSubs flag. Being Overridable, it can be replaced in a derived class.
    ''' ProcesarCalculoFiniquito calls it only after c_PERC_PERCEPCIONES_, c_EXEN_EXENTOS_NOMINA_
    ''' and c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' A captured 53 takes Cap1. Otherwise it copies item 45's Total, using 0 when that Total is
    ''' negative, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("53").Capturado Then
                CONCEPTOS.item("53").Total = CONCEPTOS.item("53").Cap1
            Else
                If CONCEPTOS.item("45").Total < 0 Then
                    CONCEPTOS.item("53").Total = 0
                Else
                    CONCEPTOS.item("53").Total = CONCEPTOS.item("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 54B. A captured item uses the first non-zero of Cap1 to Cap3. Otherwise, when an
    ''' item-54 saldo exists, the Total is the 54 and 54A saldos plus twice item 42's Total, less
    ''' the annual accumulation of 54B itself. For example, saldos of 5000 and 5000, a 42 Total of
    ''' 300 and 2000 accumulated give 5000 + 5000 + 600 - 2000 = 8600.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim AportacionFA As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim Concepto54B As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Concepto54B = mCONCEPTOS.Item("54B")
            CONCEPTOS = mCONCEPTOS

            If Concepto54B.Capturado Then
                If Concepto54B.Cap1 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap1
                ElseIf Concepto54B.Cap2 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap2
                ElseIf Concepto54B.Cap3 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap3
                Else
                    Concepto54B.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    Concepto54B.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + CONCEPTOS.Item("42").Total * 2 - AportacionFA
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets item 58, starting from 0, so it ends at 0 unless one of the rules below fires. A
    ''' captured Cap1 wins. Otherwise nothing is charged unless DVIG is non-zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ANUALESYTRIMES As CLS_COLLECTION_CONCEPTOS
            Dim BaseDaT As Double

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALESYTRIMES = mANUALES

            BaseDaT = (IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            CONCEPTOS.item("58").Total = 0

            If CONCEPTOS.item("58").Capturado Then
                CONCEPTOS.item("58").Total = CONCEPTOS.item("58").Cap1
            ElseIf CONCEPTOS.item("DVIG").Total <> 0 Then

                ' And binds tighter than Or in VB, so the flat CuotaSindicalMonto applies in two
                ' cases. The first is a worker with CategoriaFactor S and a non-zero monto in a
                ' company outside the listed keys. The second is any company-005 worker whose
                ' ClaveSucursal is not 005, with no check on category or monto.
                If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                   (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And _
                   TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") Or _
                    (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then

                    CONCEPTOS.item("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' For CategoriaFactor S in the listed companies, company 003 is charged 3
                    ' percent of SueldoDiario per DNOM day, so 400 over 7 days gives 84. Company
                    ' 009 with DNOM above 0 is charged twice CuotaSindicalMonto less the monthly
                    ' accumulation of item 58A, so a monto of 50 with 30 accumulated gives 70.
                    ' Other listed companies stay at 0.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then

                        If TRABAJADOR.ClaveCompania.Trim = "003" Then
                            CONCEPTOS.item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * CONCEPTOS.item("DNOM").Total
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.item("DNOM").Total > 0 Then
                            CONCEPTOS.item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only companies 009 and 012 are charged, and only for CategoriaFactor S with at least one
    ''' DNOM day. A captured item uses Cap1. Otherwise the charge tops the monthly accumulation of
    ''' 58A up to 69, so 40 already accumulated gives 29. When the accumulation has reached 69, or
    ''' the worker is outside the rule, Total is not written and keeps its earlier value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ANUALESYTRIMES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            ANUALESYTRIMES = mANUALES
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58A").Capturado Then
                        CONCEPTOS.Item("58A").Total = CONCEPTOS.Item("58A").Cap1
                    Else
                        If ANUALESYTRIMES.Item("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS.Item("58A").Total = 69 - ANUALESYTRIMES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the rule of d_58A_SEGURO_VIDA_CROC_FIN_ to item 58B, with a monthly top-up to 5. Two
    ''' accumulated gives 3, and 5 or more leaves Total unwritten.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ANUALESYTRIMES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            ANUALESYTRIMES = mANUALES
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58B").Capturado Then
                        CONCEPTOS.Item("58B").Total = CONCEPTOS.Item("58B").Cap1
                    Else
                        If ANUALESYTRIMES.Item("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS.Item("58B").Total = 5 - ANUALESYTRIMES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets item 66 only while item 56 is non-zero, so it must follow the step that fills 56;
    ''' otherwise 66 is 0. A captured item uses the first non-zero of Cap1 to Cap3, or 0 when all
    ''' are empty. Otherwise it charges what is missing for the bimonthly accumulation to reach
    ''' PolizaSeguroInfonavit. A poliza of 15 with 10 accumulated gives 5, and the charge is 0 once
    ''' the accumulation reaches the poliza.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("56").Total <> 0 Then

                If CONCEPTOS.item("66").Capturado Then
                    If CONCEPTOS.item("66").Cap1 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap1
                    ElseIf CONCEPTOS.item("66").Cap2 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap2
                    ElseIf CONCEPTOS.item("66").Cap3 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap3
                    Else
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap1
                    End If
                Else

                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.item("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS.item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 99 is set, from Cap1; otherwise Total keeps its earlier value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If CONCEPTOS.item("99").Capturado Then
                CONCEPTOS.item("99").Total = CONCEPTOS.item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    'DIAS FIN
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Dim DiasIncapacidadEG As Integer = 0
            Dim DiasIncapEGMat As Integer = 0

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS.item("DINCAP").Capturado Then
                CONCEPTOS.item("DINCAP").Total = CONCEPTOS.item("DINCAP").Cap1
            Else

                Dim dFechaInicial As Date
                Dim dFechaFinal As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    dFechaInicial = PERIODO.FechaCorteInicial
                    dFechaFinal = PERIODO.FechaCorteFinal
                Else
                    dFechaInicial = PERIODO.FechaInicial
                    dFechaFinal = PERIODO.FechaFinal
                End If

                ' A last movement dated inside the window moves the window's start to that date.
                ' With a window from the 1st to the 15th and FechaUltimoMov on the 5th, only rows
                ' from the 5th to the 15th count.
                If TRABAJADOR.FechaUltimoMov >= dFechaInicial And TRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                    dFechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                Dim dtAusentismos As DataTable
                Dim RowsAusentismos() As DataRow
                Dim Filter As String

                Dim DiasFaltasINJ As Integer = 0

                dtAusentismos = TRABAJADOR.GetAusentismos

                If Not dtAusentismos Is Nothing Then

                    Filter = "(fecha_ausentismo>=#" & Format(dFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(dFechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                 "(tipo_ausentismo IN ('I'))"

                    RowsAusentismos = dtAusentismos.Select(Filter)

                    DiasFaltasINJ = RowsAusentismos.Length

                End If
                CONCEPTOS.item("DINCAP").Total = DiasFaltasINJ
            End If



        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIASF takes Cap1. Otherwise the count happens only when PagoVigencia is NO; for
    ''' any other value DIASF is left unchanged. It is the number of gdtFALTAS rows whose cve146
    ''' equals the trimmed worker key, capped at 6 for ClaveTipoNomina 1. Both Cap1 and Total
    ''' receive the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim DiasFaltasINJ As Integer = 0


            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            If CONCEPTOS.item("DIASF").Capturado Then
                CONCEPTOS.item("DIASF").Total = CONCEPTOS.item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFechaInicial As Date
                    Dim dFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = PERIODO.FechaCorteInicial
                        dFechaFinal = PERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = PERIODO.FechaInicial
                        dFechaFinal = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= dFechaInicial And TRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                        dFechaInicial = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Doubled single quotes keep the key a literal in the filter. The filter
                    ' matches on cve146 only, so every gdtFALTAS row for the worker counts as one
                    ' day.
                    Dim Filter1 As String = "(cve146='" & Replace(TRABAJADOR.Clave.Trim, "'", "''") & "')"
                    Dim RowsNew() As DataRow
                    RowsNew = gdtFALTAS.Select(Filter1)

                    DiasFaltasINJ = RowsNew.Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltasINJ > 6 Then
                        DiasFaltasINJ = 6
                    End If

                    CONCEPTOS.item("DIASF").Cap1 = DiasFaltasINJ
                    CONCEPTOS.item("DIASF").Total = DiasFaltasINJ
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 when the item is captured or Cap1 is non-zero. Otherwise DVIG is the
    ''' worker's DiasTrabajados less DVAC. The base is fixed at 15 instead when PagoConfianza is on,
    ''' the worker type is not SA, and a month-end period of at least 15 days has more than 15 days
    ''' worked. The result is floored at 0, and DVAC must be set before this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim DiasTrab As Integer = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("DVIG").Cap1 <> 0 Or CONCEPTOS.item("DVIG").Capturado Then
                CONCEPTOS.item("DVIG").Total = CONCEPTOS.item("DVIG").Cap1
            Else

                If gPARAMS02.PagoConfianza Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then

                        ' Example: DiasTrabajados 16, a 16-day period and DVAC 3 give 15 - 3 = 12,
                        ' while DiasTrabajados 14 gives 14 - 3 = 11.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.item("DVIG").Total = 15 - CONCEPTOS.item("DVAC").Total
                        Else
                            CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                        End If

                    Else
                        CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                    End If
                Else
                    CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                End If

            End If

            If CONCEPTOS.item("DVIG").Total < 0 Then CONCEPTOS.item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of types F, I, O, P, R, S and PE between the period's cut
    ''' dates into DAUS. It then subtracts that count from DVIG and floors DVIG at 0. The
    ''' subtraction works on DVIG as it stands, so DVIG must be set first, and running this twice in
    ''' one calculation removes the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dtAusentismos As DataTable
        Dim RowsINJ() As DataRow
        Dim AusentismosINJ As Integer
        Dim Filter As String
        Dim DiasFechaInicial As Date
        Dim DiasFechaFinal As Date

        Dim Mes As Integer
        Dim Ano As Integer

        Try

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Mes = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Ano = CInt(PERIODO.FechaCorteFinal.Year.ToString)

            ' For a January cut, Mes wraps to 12 and Ano moves back to the previous year.
            If Mes <= 0 Then
                Mes = 12
                Ano -= 1
            End If

            DiasFechaInicial = CDate("23/" & Mes & "/" & Ano)
            DiasFechaFinal = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)

            dtAusentismos = TRABAJADOR.GetAusentismos

            If Not dtAusentismos Is Nothing Then


                Filter = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                         "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                             "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))" 'eliminamos permiso con sueldo.

                RowsINJ = dtAusentismos.Select(Filter)

                AusentismosINJ = RowsINJ.Length


            End If
            CONCEPTOS.item("DAUS").Total = 0
            ' AusentismosINJ stays 0 when GetAusentismos returns Nothing, so DAUS is then 0 and
            ' DVIG is not reduced.
            CONCEPTOS.item("DAUS").Total = AusentismosINJ


            ' Example: DVIG 12 with 3 absence rows becomes 9, while 15 rows would give -3, which
            ' is raised to 0.
            CONCEPTOS.item("DVIG").Total -= CONCEPTOS.item("DAUS").Total

            If CONCEPTOS.item("DVIG").Total < 0 Then CONCEPTOS.item("DVIG").Total = 0


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU rounded to a whole number and stores the rounding difference,
    ''' to two decimals, in REDO. It then adds REDO to DEDU so that PERC minus DEDU equals TOTA
    ''' again. A second call finds a whole difference and adds a REDO of 0.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double
            Dim REDONDEO As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            CONCEPTOS.item("TOTA").Total = CONCEPTOS.item("PERC").Total - CONCEPTOS.item("DEDU").Total

            Total = CONCEPTOS.item("TOTA").Total

            Total = Math.Round(Total, 0)

            ' Example: PERC 10234.60 and DEDU 2000.00 give 8234.60, so TOTA is 8235, REDO -0.40
            ' and DEDU 1999.60. Math.Round with no mode rounds a half to even, so 8234.50 gives
            ' 8234 and REDO 0.50.
            REDONDEO = CONCEPTOS.item("TOTA").Total - Total
            REDONDEO = Math.Round(REDONDEO, 2)

            CONCEPTOS.item("REDO").Total = REDONDEO
            CONCEPTOS.item("TOTA").Total = Total

            CONCEPTOS.item("DEDU").Total += CONCEPTOS.item("REDO").Total
        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Wraps the inherited EXENTOS_INDEMNIZACION_G_ in its own handler. In ProcesarCalculoFiniquito
    ''' it follows p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_, p_32B_GRATIF_RETIRO_FIN_
    ''' and p_33_PRIMA_ANTIGUEDAD_, so the totals of 32, 32A, 32B and 33 are set by the time it
    ''' runs.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement on mCONCEPTOS in a fixed order. Day counts come first, then the p_
    ''' items, then fnAplicaPercepciones and the PERC, EXEN and PGR1 totals. After those come
    ''' fnAplicaSaldoSyDeducciones, the ISPT step and the d_ items, then the provisions, and finally
    ''' PERC, DEDU, CHEQ and c_DOS_POR_CIENTO_SN_. Each step reads items that earlier steps wrote,
    ''' so moving a call can change results without raising any error. LiqPrestamos reaches only
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' Day counts come first because methods further down, such as p_45_ValesDespensa_FIN
            ' and p_45A_ComplementoVales_FIN_, read DVIG, DNOM, SEPD, DVAC and DAUS.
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

            ' SEPD is counted only for SEMANAL periods whose TipoNomina is not 6. Otherwise it
            ' keeps its earlier value, which p_45_ValesDespensa_FIN still adds to its day count.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' METODOS DE INCAPACIDADES Y RT

            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'METODOS PARA DIAS FALTANTES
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


            ' The item-10 calculation reads only SueldoDiario, the captured fields and gPARAMS02,
            ' so its place here matters only for the PGR1 increments it makes.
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

            ' p_20A_VacacionesProporcion must stay ahead of p_21_PRIMA_VACACIONAL_FIN_, because it
            ' seeds item 21's Cap1 and Capturado, which decide the item-21 route. It also writes
            ' DVAC, which p_45A_ComplementoVales_FIN_ reads later.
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

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Every indemnity item is set before c_EXENTOS_INDEMNIZACION_ runs. p_32_Indemnizacion
            ' and p_33_PRIMA_ANTIGUEDAD_ write no Exento or Gravado themselves.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'NECESARIO PARA FINIQUITOS

            ' Each _FIN premium method follows its base counterpart and adds whatever Total its
            ' item then holds to PGR1. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after
            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so its copy into 40B comes after 40B's PGR1
            ' increment.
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

            ' d_53_VALES_DESPENSA_FIN, much further down, copies item 45's Total as it stands at
            ' that point.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Every p_ method, including each direct PGR1 increment made above, has run before
            ' these totals are built.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' d_51_ISPT_ProyectaSUBSMen_FIN comes after fnAplicaSaldoSyDeducciones and the PERC,
            ' EXEN and PGR1 totals, and it receives the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only while DVIG is positive.
            ' d_66 also reads item 56, so it must stay after d_56.
            If mCONCEPTOS.item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is built a second time here, after the d_ items and provisions, and is followed
            ' by DEDU, c_CHEQ_NOMINA_ELECTRONICA_ and c_DOS_POR_CIENTO_SN_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception that reaches this handler ends the run at the failing step. Every later
            ' call is skipped, and the items keep their partial results.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
