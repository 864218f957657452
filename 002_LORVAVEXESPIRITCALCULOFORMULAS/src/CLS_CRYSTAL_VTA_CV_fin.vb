' Computes the concepts of a finiquito for one worker, on top of the CLS_CRYSTAL_VTA_CV
' calculations, inside one shared CLS_COLLECTION_CONCEPTOS addressed by concept key.
' ProcesarCalculoFiniquito runs day counters, perceptions, deductions, provisions and totals in a
' fixed order, and later steps read what earlier ones wrote. For example, EX10 and EX17 limit the
' exemption of 17 and 18, "20A".Cap1 feeds DVAC and 21, "45" feeds "53", and many perceptions add
' their taxable part to PGR1. A concept flagged Capturado takes manual values from Cap1 to Cap3.
' Otherwise amounts come from the worker, the CLS_FINIQUITO data, stored balances and gPARAMS02.
Imports minetraware.clases
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' None of the methods shown here read or write instance fields. All state passes through the
''' collections and objects given as arguments, plus the global gPARAMS02 and the global data
''' tables. Each method shows its own exceptions in a message box, and the run continues with the
''' values already written.
''' </summary>
Public Class CLS_CRYSTAL_VTA_CV_fin
    Inherits CLS_CRYSTAL_VTA_CV

    Private OPERACION As String

    ''' <summary>
    ''' Computes overtime concepts 10 (hours at double rate) and 11 (hours at triple rate), plus 17
    ''' and 18 (Cap1 times twice SueldoDiario), splitting each into Exento and Gravado. All of them
    ''' draw on one exemption limit, consumed in order: 17 is checked against what EX10 already
    ''' used, and 18 against EX10 plus EX17. The blocks must therefore stay in this order. Only 10,
    ''' 11 and EX10 are zeroed first. 17, 18, EX17 and EX18 keep any earlier value when their
    ''' capture conditions do not set them.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRABAJADOR As CLS_TRABAJADOR
        Dim cPERIODO As CLS_PERIODO
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            ' Zeroing EX10 means it reads as 0 in the 17 and 18 blocks when concept 10 was not
            ' captured, so those blocks get the whole limit.
            dbo.Item("10").Total = 0.0
            dbo.Item("11").Total = 0.0
            dbo.Item("EX10").Total = 0.0

            ' HorasDobles is 1 when "10".Cap1 is below 9 and 2 otherwise, and it doubles the
            ' exemption limit of every overtime block. It is computed before any Capturado check,
            ' so 17 and 18 use it even when 10 is not captured. Example: Cap1 = 10 gives 2, so
            ' with a base of 100 the limit is 100 × 5 × 2 = 1000.
            Dim HorasDobles As Integer = IIf(dbo.Item("10").Cap1 < 9, 1 * 1, 2 * 1)

            If dbo.Item("10").Capturado Then
                ' Cap1 holds hours and Cap2 a direct amount, and exactly one of them must be
                ' nonzero. The hourly rate is SueldoDiario / 8, paid double: SueldoDiario 400 and
                ' Cap1 3 give 400 / 8 × 2 × 3 = 300. If both or neither are nonzero, the total
                ' stays at the 0 set above.
                If dbo.Item("10").Cap1 <> 0.0 And dbo.Item("10").Cap2 = 0.0 Then dbo.Item("10").Total = cTRABAJADOR.SueldoDiario / 8 * 2 * dbo.Item("10").Cap1
                If dbo.Item("10").Cap1 = 0.0 And dbo.Item("10").Cap2 <> 0.0 Then dbo.Item("10").Total = dbo.Item("10").Cap2
                ' Exento_UMA picks the daily UMA value as base, otherwise SalarioMinimoDf. The
                ' limit is five times that base, doubled again by HorasDobles.
                Dim UMA_EJE As Double = IIf(dbo.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoMaximo As Double = UMA_EJE * 5 * HorasDobles
                ' A worker whose daily wage is at most SalarioMinimoDf has the whole amount
                ' exempt, and nothing is added to PGR1.
                If cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dbo.Item("EX10").Total = dbo.Item("10").Total
                    dbo.Item("10").Exento = dbo.Item("10").Total
                    dbo.Item("10").Gravado = dbo.Item("10").Total - dbo.Item("10").Exento
                Else
                    ' Above that wage, half the amount is exempt up to the limit and the rest is
                    ' added to PGR1. Example: Total 300 with limit 500: 150 fits, so EX10 = 150,
                    ' PGR1 grows by 150 and Gravado = 150.
                    If dbo.Item("10").Total / 2 <= ExentoMaximo Then
                        dbo.Item("EX10").Total = dbo.Item("10").Total / 2
                        dbo.Item("PGR1").Total += dbo.Item("10").Total / 2
                        dbo.Item("10").Exento = dbo.Item("10").Total / 2
                        dbo.Item("10").Gravado = dbo.Item("10").Total - dbo.Item("10").Exento
                    Else
                        ' Here half the amount exceeds the limit, so the limit itself is exempt.
                        ' Example: Total 1400 with limit 500: 700 > 500, so EX10 = 500 and PGR1
                        ' grows by 900.
                        dbo.Item("EX10").Total = ExentoMaximo
                        dbo.Item("PGR1").Total += dbo.Item("10").Total - (ExentoMaximo)
                        dbo.Item("10").Exento = ExentoMaximo
                        dbo.Item("10").Gravado = dbo.Item("10").Total - dbo.Item("10").Exento
                    End If
                End If
            End If

            ' Triple-rate hours have no exemption: Cap1 hours × SueldoDiario / 8 × 3, all taxable
            ' and all added to PGR1. Example: 400 / 8 × 3 × 2 = 300. Cap2 plays no part here.
            If dbo.Item("11").Capturado Then
                dbo.Item("11").Total = cTRABAJADOR.SueldoDiario / 8 * 3 * dbo.Item("11").Cap1
                dbo.Item("PGR1").Total += dbo.Item("11").Total
                dbo.Item("11").Exento = 0.0
                dbo.Item("11").Gravado = dbo.Item("11").Total - dbo.Item("11").Exento

            End If


            If dbo.Item("17").Capturado Then
                ' Here Cap1 is multiplied by twice the full SueldoDiario, not by the hourly rate.
                ' Example: 400 × 2 × 1 = 800.
                If dbo.Item("17").Cap1 <> 0.0 And dbo.Item("17").Cap2 = 0.0 Then dbo.Item("17").Total = cTRABAJADOR.SueldoDiario * 2 * dbo.Item("17").Cap1
                If dbo.Item("17").Cap1 = 0.0 And dbo.Item("17").Cap2 <> 0.0 Then dbo.Item("17").Total = dbo.Item("17").Cap2
                Dim UMA_EJE As Double = IIf(dbo.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoMaximo As Double = UMA_EJE * 5 * HorasDobles
                If cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dbo.Item("EX17").Total = dbo.Item("17").Total
                    dbo.Item("17").Exento = dbo.Item("17").Total
                    dbo.Item("17").Gravado = dbo.Item("17").Total - dbo.Item("17").Exento
                Else
                    ' Half of 17 plus what EX10 already took must fit in the same limit. Example:
                    ' limit 500, EX10 150, Total 800: 400 + 150 = 550 > 500, so EX17 = 350 and
                    ' PGR1 grows by 450.
                    If (dbo.Item("17").Total / 2) + dbo.Item("EX10").Total <= ExentoMaximo Then
                        dbo.Item("EX17").Total = dbo.Item("17").Total / 2
                        dbo.Item("PGR1").Total += dbo.Item("17").Total / 2
                        dbo.Item("17").Exento = dbo.Item("17").Total / 2
                        dbo.Item("17").Gravado = dbo.Item("17").Total - dbo.Item("17").Exento
                    Else
                        ' The remainder of the shared limit becomes the exempt part of 17, and
                        ' PGR1 receives the rest of its total.
                        dbo.Item("EX17").Total = ExentoMaximo - dbo.Item("EX10").Total
                        dbo.Item("PGR1").Total += dbo.Item("17").Total - dbo.Item("EX17").Total
                        dbo.Item("17").Exento = ExentoMaximo - dbo.Item("EX10").Total
                        dbo.Item("17").Gravado = dbo.Item("17").Total - dbo.Item("17").Exento
                    End If
                End If

            End If

            If dbo.Item("18").Capturado Then
                If dbo.Item("18").Cap1 <> 0.0 And dbo.Item("18").Cap2 = 0.0 Then dbo.Item("18").Total = cTRABAJADOR.SueldoDiario * 2 * dbo.Item("18").Cap1
                If dbo.Item("18").Cap1 = 0.0 And dbo.Item("18").Cap2 <> 0.0 Then dbo.Item("18").Total = dbo.Item("18").Cap2
                Dim UMA_EJE As Double = IIf(dbo.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoMaximo As Double = UMA_EJE * 5 * HorasDobles
                If cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dbo.Item("EX18").Total = dbo.Item("18").Total
                    dbo.Item("18").Exento = dbo.Item("18").Total
                    dbo.Item("18").Gravado = dbo.Item("18").Total - dbo.Item("18").Exento
                Else
                    ' Concept 18 gets only what EX10 and EX17 left of the limit. Example: limit
                    ' 1000, EX10 300, EX17 400, Total 800: 400 + 700 > 1000, so EX18 = 300 and
                    ' PGR1 grows by 500.
                    If (dbo.Item("18").Total / 2) + dbo.Item("EX10").Total + dbo.Item("EX17").Total <= ExentoMaximo Then
                        dbo.Item("EX18").Total = dbo.Item("18").Total / 2
                        dbo.Item("PGR1").Total += dbo.Item("18").Total / 2
                        dbo.Item("18").Exento = dbo.Item("18").Total / 2
                        dbo.Item("18").Gravado = dbo.Item("18").Total - dbo.Item("18").Exento
                    Else
                        dbo.Item("EX18").Total = ExentoMaximo - dbo.Item("EX10").Total - dbo.Item("EX17").Total
                        dbo.Item("PGR1").Total += dbo.Item("18").Total - dbo.Item("EX18").Total
                        dbo.Item("18").Exento = ExentoMaximo - dbo.Item("EX10").Total - dbo.Item("EX17").Total
                        dbo.Item("18").Gravado = dbo.Item("18").Total - dbo.Item("18").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            ' The Total, Exento and PGR1 changes made before the exception stay in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 19 as a number of days × SueldoDiario × gPARAMS02.PrimaDominical. One base
    ''' (UMA or SalarioMinimoDf) per day is exempt, and the excess is added to PGR1. It runs when
    ''' Cap1 or Cap2 is nonzero or the concept is captured. Cap2 wins over Cap1 and skips all
    ''' exclusion checks. The Cap1 path first drops the worker by type, department, position or a
    ''' Sunday rest day. Total is never reset, so a captured concept with both Caps zero keeps its
    ''' previous values.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS


        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            dbo = mCONCEPTOS

            If dbo.Item("19").Cap1 <> 0.0 Or dbo.Item("19").Cap2 <> 0.0 Or dbo.Item("19").Capturado = True Then
                If dbo.Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 = 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With a
                    ' base of 100 the exempt limit is 100 × 2 = 200, so the total is not above it
                    ' and the whole 200 is exempt.
                    dbo.Item("19").Total = dbo.Item("19").Cap2 * cTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim UMA_EJE As Double = IIf(dbo.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Over the per-day limit, the exempt part is capped and the excess goes to
                    ' PGR1. Example: Total 300 with limit 200 gives EX19 200 and PGR1 + 100.
                    If dbo.Item("19").Total > UMA_EJE * dbo.Item("19").Cap2 Then
                        dbo.Item("EX19").Total = UMA_EJE * dbo.Item("19").Cap2
                        dbo.Item("PGR1").Total += dbo.Item("19").Total - (UMA_EJE * dbo.Item("19").Cap2)

                        dbo.Item("19").Exento = UMA_EJE * dbo.Item("19").Cap2
                        dbo.Item("19").Gravado = dbo.Item("19").Total - dbo.Item("19").Exento
                    Else
                        dbo.Item("EX19").Total = dbo.Item("19").Total

                        dbo.Item("19").Exento = dbo.Item("19").Total
                        dbo.Item("19").Gravado = dbo.Item("19").Total - dbo.Item("19").Exento
                    End If
                ElseIf dbo.Item("19").Cap1 <> 0.0 Then
                    ' A key that is a whole entry of the parameter list excludes the worker.
                    If cTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & cTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Clearing Capturado and leaving without touching Total means the
                        ' concept's earlier Total and split stay as they were. The same holds for
                        ' the three checks below.
                        dbo.Item("19").Capturado = False
                        Exit Function
                    End If
                    If cTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & cTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        dbo.Item("19").Capturado = False
                        Exit Function
                    End If

                    If cTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & cTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        dbo.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' Either rest day equal to DOMINGO after trimming excludes the worker.
                    If cTRABAJADOR.Descanso1.Trim = "DOMINGO" Or cTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        dbo.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' This is the same formula as the Cap2 branch, applied to Cap1 days.
                    dbo.Item("19").Total = dbo.Item("19").Cap1 * cTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim UMA_EJE As Double = IIf(dbo.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If dbo.Item("19").Total > UMA_EJE * dbo.Item("19").Cap1 Then
                        dbo.Item("EX19").Total = UMA_EJE * dbo.Item("19").Cap1
                        dbo.Item("PGR1").Total += dbo.Item("19").Total - (UMA_EJE * dbo.Item("19").Cap1)
                        dbo.Item("19").Exento = UMA_EJE * dbo.Item("19").Cap1
                        dbo.Item("19").Gravado = dbo.Item("19").Total - dbo.Item("19").Exento
                    Else
                        dbo.Item("EX19").Total = dbo.Item("19").Total
                        dbo.Item("19").Exento = dbo.Item("19").Total
                        dbo.Item("19").Gravado = dbo.Item("19").Total - dbo.Item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 20A. Captured: Cap1 days × SueldoDiario, or the Cap2 amount when Cap1 is zero,
    ''' added to PGR1 in full. Not captured and not F09: days since the last anniversary, converted
    ''' into earned days at PrestacionVacaciones per 365. F09: days looked up from
    ''' FactoresDiferentes by whole years of service. Afterwards DVAC mirrors 20A.Cap1. Concept 21
    ''' is seeded with those days unless it is already captured or has Cap3.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If dbo.Item("20A").Capturado Then
                Dim Monto As Double
                If dbo.Item("20A").Cap1 <> 0.0 Then Monto = dbo.Item("20A").Cap1 * cTRABAJADOR.SueldoDiario Else Monto = dbo.Item("20A").Cap2
                dbo.Item("20A").Total = Monto
                dbo.Item("PGR1").Total += dbo.Item("20A").Total
                dbo.Item("20A").Exento = 0.0
                dbo.Item("20A").Gravado = dbo.Item("20A").Total - dbo.Item("20A").Exento
            Else
                ' The expression reads as (ClaveFiniquito.Trim = "F09") = False. This branch
                ' therefore takes every key except F09, and the ElseIf below takes exactly F09.
                If mFINIQUITO.ClaveFiniquito.Trim = "F09" = False Then

                    ' Concept 21 is cleared here so the block at the end of the method refills it
                    ' with the days computed now.
                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False


                    Dim Dias As Integer

                    ' The span starts at the anniversary returned by fnUltimoAniversario for
                    ' FechaIngreso. When that date lies after FechaBaja, it is moved back one year
                    ' before counting.
                    Dim FechaInicio As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FechaInicio Then FechaInicio = DateAdd(DateInterval.Year, -1, FechaInicio)

                    Dim Factor As Double
                    Dim Acumulado As Double
                    Dim DiasVac_Capturado As Double = 0.0

                    ' DiasVac_Capturado is fixed at 0 here, so NuevoAcumulado ends up as Factor ×
                    ' Dias alone.
                    Acumulado = DiasVac_Capturado


                    ' The count is inclusive, since start and leaving day both count: a start and
                    ' leave on the same day give 1.
                    Dias = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1
                    ' Factor is the vacation days earned per calendar day. Example:
                    ' PrestacionVacaciones 12 and Dias 73 give 12 / 365 × 73 = 2.4 days, and with
                    ' SueldoDiario 400 the result is 960.
                    Factor = cTRABAJADOR.PrestacionVacaciones / 365


                    Dim NuevoAcumulado As Double = Acumulado
                    NuevoAcumulado += Factor * Dias

                    Dim Resultado As Double = NuevoAcumulado * cTRABAJADOR.SueldoDiario


                    Dim PrimaVacacional As Double = (Resultado + dbo.Item("20A").Total) * (cTRABAJADOR.PrestacionPrimaVacacional / 100)


                    ' Cap1 keeps the fractional days, which DVAC and concept 21 read below.
                    dbo.Item("20A").Cap1 = NuevoAcumulado
                    dbo.Item("20A").Total = Resultado
                    ' The whole proportional amount is taxable and is added to PGR1.
                    dbo.Item("PGR1").Total += Resultado
                    dbo.Item("20A").Exento = 0.0
                    dbo.Item("20A").Gravado = dbo.Item("20A").Total - dbo.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    mCONCEPTOS.Item("21").Cap1 = 0.0
                    mCONCEPTOS.Item("21").Capturado = False

                    ' Whole years of service are the inclusive days integer-divided by 365, with a
                    ' minimum of 1. Example: 800 days give 2, and 100 days give 0, which is raised
                    ' to 1.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Dias \= 365
                    Dias = Convert.ToInt32(Decimal.Truncate(Dias))
                    Dias = IIf(Dias <= 0, 1, Dias)

                    Dim DiasVac_Capturado As Double = 0.0

                    Dim drVAC As DataRow
                    Dim dtVAC As DataTable

                    ' The first row's VACACIONES_DIF gives the days. A DBNull value or a Nothing
                    ' table leaves 0. A table with no rows makes Rows(0) throw, which the Catch
                    ' below reports.
                    dtVAC = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    If dtVAC IsNot Nothing Then
                        drVAC = dtVAC.Rows(0)
                        DiasVac_Capturado = IIf(IsDBNull(drVAC("VACACIONES_DIF")) = False, drVAC("VACACIONES_DIF"), 0)
                    End If

                    dbo.Item("20A").Cap1 = DiasVac_Capturado
                    ' In the F09 branch the amount is taxable but is not added to PGR1, unlike the
                    ' other two branches.
                    dbo.Item("20A").Total = DiasVac_Capturado * cTRABAJADOR.SueldoDiario
                    dbo.Item("20A").Exento = 0.0
                    dbo.Item("20A").Gravado = dbo.Item("20A").Total - dbo.Item("20A").Exento
                End If
            End If

            ' DVAC carries 20A.Cap1. When a captured amount came from Cap2, Cap1 was zero, so DVAC
            ' becomes 0.
            mCONCEPTOS.Item("DVAC").Total = dbo.Item("20A").Cap1

            ' Concept 21 is filled only when neither its Cap3 nor a capture is present. Both
            ' non-captured branches above cleared its Cap1 and flag, so there it is filled unless
            ' Cap3 is set. In the captured 20A route, a manual 21 is left alone. Setting the flag
            ' sends p_21_PRIMA_VACACIONAL_FIN_ to its captured routine with these days.
            If mCONCEPTOS.Item("21").Cap3 = 0.0 And (mCONCEPTOS.Item("21").Capturado = False) Then
                If mCONCEPTOS.Item("21").Cap1 = 0.0 And (mCONCEPTOS.Item("21").Capturado = False) Then
                    mCONCEPTOS.Item("21").Cap1 = dbo.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 20B, a day balance paid at SueldoDiario. Captured: days come from Cap1.
    ''' Otherwise, and only when PagaVac is "SI", the worker's first row in gdtVACACIONESSALDOS
    ''' supplies SALDO, PRESTACION and DURACION. The three values are written back to Cap1..Cap3 in
    ''' every case, so a captured Cap2 and Cap3 are reset to 0. The whole total is taxable and is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oFiniquito As CLS_FINIQUITO = mFINIQUITO
            Dim drVAC() As DataRow
            ' These are Integer variables, so assigning Cap1 or SALDO rounds to the nearest whole,
            ' halves to even: 2.5 days pay as 2 and 3.5 as 4.
            Dim DiasVac_Capturado As Integer = 0
            Dim Prestacion As Integer = 0
            Dim Duracion As Integer = 0
            If dbo.Item("20B").Capturado Then
                DiasVac_Capturado = dbo.Item("20B").Cap1
            Else
                If oFiniquito.PagaVac = "SI" Then
                    ' Single quotes in the key are doubled so the filter string stays valid. Only
                    ' the first matching row is used.
                    drVAC = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(oFiniquito.ClaveTrabajador, "'", "''") & "'")
                    If drVAC.Length > 0 Then
                        DiasVac_Capturado = drVAC(0).Item("SALDO")
                        Prestacion = drVAC(0).Item("PRESTACION")
                        Duracion = drVAC(0).Item("DURACION")

                        dbo.Item("20B").Cap1 = DiasVac_Capturado
                        dbo.Item("20B").Cap2 = Prestacion
                        dbo.Item("20B").Cap3 = Duracion
                    End If
                End If

            End If

            dbo.Item("20B").Cap1 = DiasVac_Capturado
            dbo.Item("20B").Cap2 = Prestacion
            dbo.Item("20B").Cap3 = Duracion
            dbo.Item("20B").Total = DiasVac_Capturado * oTrabajador.SueldoDiario
            dbo.Item("20B").Exento = 0.0
            dbo.Item("20B").Gravado = dbo.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dispatches concept 21 to the captured routine when it is flagged Capturado or has a nonzero
    ''' Cap3, and to the proportional routine otherwise. The annual collection is passed to both. In
    ''' the driver it runs after p_20A_VacacionesProporcion, which may already have set 21's flag
    ''' and Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS
        Dim dboANUAL As CLS_COLLECTION_CONCEPTOS


        Try
            dbo = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            dboANUAL = mCONCEPTOSANUALES
            If dbo.Item("21").Capturado = True Or dbo.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, cPERIODO, dbo, dboANUAL)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, dbo, dboANUAL)
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 and its exempt part. Captured: Cap1 as an amount, else Cap2, else 0. Not
    ''' F09: days to FechaBaja minus absences of types F, P, X and S, earned at PrestacionAguinaldo
    ''' per 365 and paid at SueldoDiario. F09: days from FactoresDiferentes. Then up to 30 days of
    ''' base is exempt, less what EX30 already exempted this year. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADOR
        Try
            dbo = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            If dbo.Item("30").Capturado Then
                If dbo.Item("30").Cap1 <> 0.0 Then
                    dbo.Item("30").Total = dbo.Item("30").Cap1
                ElseIf dbo.Item("30").Cap2 <> 0.0 Then
                    dbo.Item("30").Total = dbo.Item("30").Cap2
                Else
                    dbo.Item("30").Total = 0.0
                End If
            Else
                ' The same (x = "F09") = False reading applies, so this branch covers every key
                ' except F09.
                If mFINIQUITO.ClaveFiniquito.Trim = "F09" = False Then
                    ' The count starts on 1 January of the leaving year.
                    Dim FechaInicio As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A worker hired during the leaving year counts from FechaIngreso instead.
                    If mFINIQUITO.FechaIngreso >= FechaInicio Then FechaInicio = mFINIQUITO.FechaIngreso

                    Dim drAUS() As DataRow
                    Dim dtAUS As DataTable
                    Dim qAUS As String
                    Dim Faltas As Integer
                    ' With no absence table, Faltas stays at its default of 0.
                    dtAUS = cTRABAJADOR.GetAusentismos

                    If dtAUS IsNot Nothing Then
                        ' Both dates are written as MM/dd/yyyy between # signs, which DataTable
                        ' filter expressions read as invariant-culture dates. Both ends of the
                        ' range are inclusive.
                        qAUS = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        drAUS = dtAUS.Select(qAUS)
                        Faltas = drAUS.Length
                    End If

                    ' Example: a 90-day span with 3 absences gives 87 days. PrestacionAguinaldo 15
                    ' then gives 15 / 365 × 87 ≈ 3.575 days, and at SueldoDiario 400 about
                    ' 1430.14.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1
                    Dias = Dias - Faltas

                    Dim Factor As Double = cTRABAJADOR.PrestacionAguinaldo / 365
                    Dim Acumulado As Double = Dias

                    Dim Resultado As Double = Factor * Acumulado * cTRABAJADOR.SueldoDiario


                    ' Cap1 holds the earned days, not the counted calendar days.
                    dbo.Item("30").Cap1 = Factor * Acumulado
                    dbo.Item("30").Total = Resultado
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' This is the same whole-years computation as in the vacation method, floored
                    ' at 1 and passed to FactoresDiferentes.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Dias \= 365
                    Dias = Convert.ToInt32(Decimal.Truncate(Dias))
                    Dias = IIf(Dias <= 0, 1, Dias)

                    Dim Dias_Capturado As Integer = 0

                    Dim drAGD As DataRow
                    Dim dtAGD As DataTable

                    dtAGD = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    If dtAGD IsNot Nothing Then
                        drAGD = dtAGD.Rows(0)
                        ' AGUINALDO_DIF goes into an Integer, so a fractional value is rounded,
                        ' halves to even. A Nothing table leaves 0.
                        Dias_Capturado = IIf(IsDBNull(drAGD("AGUINALDO_DIF")) = False, drAGD("AGUINALDO_DIF"), 0)
                    End If
                    dbo.Item("30").Cap1 = Dias_Capturado
                    dbo.Item("30").Total = Dias_Capturado * cTRABAJADOR.SueldoDiario
                End If
            End If
            ' The exempt limit is 30 × daily UMA or SalarioMinimoDf, minus the annual EX30
            ' accumulation, floored at 0. Example: a base of 100 gives 3000, and with 1000 already
            ' exempt, 2000 remains. A Total of 2500 then yields EX30 2000 and Gravado 500.
            Dim UMA_EJE As Double = IIf(dbo.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            UMA_EJE -= mANUALES.Item("EX30").AcumuladoAnual

            UMA_EJE = IIf(UMA_EJE < 0, 0, UMA_EJE)


            ' With a positive limit, the exempt part is the smaller of Total and the limit. A zero
            ' limit makes the whole total taxable.
            If dbo.Item("30").Total > UMA_EJE And UMA_EJE > 0 Then
                dbo.Item("EX30").Total = UMA_EJE
                dbo.Item("30").Exento = UMA_EJE
                dbo.Item("30").Gravado = dbo.Item("30").Total - dbo.Item("30").Exento


            ElseIf dbo.Item("30").Total <= UMA_EJE And UMA_EJE > 0 Then
                dbo.Item("EX30").Total = dbo.Item("30").Total
                dbo.Item("30").Exento = dbo.Item("30").Total
                dbo.Item("30").Gravado = dbo.Item("30").Total - dbo.Item("30").Exento
            ElseIf UMA_EJE = 0 Then
                dbo.Item("EX30").Total = 0
                dbo.Item("30").Exento = 0
                dbo.Item("30").Gravado = dbo.Item("30").Total - dbo.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets only Total and Cap1 of concept 32. Captured and not F05: Cap1 days × SueldoDiario, else
    ''' Cap2, else Cap3 as the amount. Every other case falls to the Else. For non-F05 keys, the
    ''' first nonzero of AntiguedadMonto, IndemnizacionMeses (30 days each), IndeminizacionDias or
    ''' AntiguedadDias sets days and amount at SueldoDiario. F05 follows the same order with Cap3 as
    ''' the daily rate, even when captured. When all four are zero, nothing is written.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim dboCON As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If dboCON.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If dboCON.Cap1 <> 0.0 Then
                    dboCON.Total = dboCON.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf dboCON.Cap2 <> 0.0 Then
                    dboCON.Total = dboCON.Cap2
                ElseIf dboCON.Cap3 <> 0.0 Then
                    dboCON.Total = dboCON.Cap3
                Else
                    dboCON.Total = 0.0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then


                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        ' Cap1 is derived back from the amount: 12000 / 400 = 30 days.
                        dboCON.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        dboCON.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        ' Example: 3 months give 90 days and, at 400 per day, 36000.
                        dboCON.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        dboCON.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        dboCON.Cap1 = mFINIQUITO.IndeminizacionDias
                        dboCON.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        dboCON.Cap1 = mFINIQUITO.AntiguedadDias
                        dboCON.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Example with F05: Cap3 500 and IndeminizacionDias 20 give Cap1 20 and Total
                    ' 10000. An AntiguedadMonto of 10000 gives Cap1 = 10000 / 500 = 20.
                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        dboCON.Cap1 = mFINIQUITO.AntiguedadMonto / dboCON.Cap3
                        dboCON.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        dboCON.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        dboCON.Total = mFINIQUITO.IndemnizacionMeses * 30 * dboCON.Cap3
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        dboCON.Cap1 = mFINIQUITO.IndeminizacionDias
                        dboCON.Total = mFINIQUITO.IndeminizacionDias * dboCON.Cap3
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        dboCON.Cap1 = mFINIQUITO.AntiguedadDias
                        dboCON.Total = mFINIQUITO.AntiguedadDias * dboCON.Cap3
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32A from a seniority in years. Captured: years come from Cap1 and Total from
    ''' Cap2. Otherwise years are AntiguedadDias / 365, rounded up to the next whole when the
    ''' fraction is at least 0.49 and left fractional when below. When years are positive and the
    ''' key is F03 or worker Antiguedad is at least 15, Cap1 and Total are recomputed from years,
    ''' worker Antiguedad and SueldoDiario, replacing captured values too. The whole total is
    ''' taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim UMA_EJE As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AntiguedadAnios As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                AntiguedadAnios = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                AntiguedadAnios = mFINIQUITO.AntiguedadDias
                AntiguedadAnios = AntiguedadAnios / 365

                ' Example: 1000 days give 2.7397 years, whose fraction 0.74 rounds it up to 3. 900
                ' days give 2.4658, whose fraction is below 0.49, so 2.4658 is kept unrounded.
                If (AntiguedadAnios - Decimal.Truncate(AntiguedadAnios)) >= 0.49 Then
                    AntiguedadAnios = Decimal.Truncate(AntiguedadAnios) + 1
                Else
                    AntiguedadAnios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If AntiguedadAnios > 0 Then
                ' When both tests hold, the second repeats the same assignment. When neither
                ' holds, Cap1 and Total stay as they were.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = AntiguedadAnios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = AntiguedadAnios * (mTRABAJADOR.Antiguedad * 365)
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
    ''' Only a captured 32B is set, to Cap1. Otherwise its Total keeps its earlier value.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dbo.Item("32B").Capturado Then
                dbo.Item("32B").Total = dbo.Item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 33. The daily rate is SueldoDiario capped at twice the base (UMA when AplicaUma
    ''' is "SI", else SalarioMinimoDf). Captured: Cap1 days at that rate, else the Cap2 amount, else
    ''' 0. Otherwise only key F03 or worker Antiguedad ≥ 15 sets it. Years come from the finiquito
    ''' Antiguedad, rounded up from a 0.49 fraction and truncated below. The result is
    ''' PrimaAntiguedad × years × rate, with Cap1 keeping PrimaAntiguedad. No exempt split is made
    ''' here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim AntiguedadAnios As Double
            Dim UMA_EJE As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If Not mCONCEPTOS.Item("33").Cap1 = 0 Then
                    ' Example: a base of 100 caps the rate at 200. SueldoDiario 400 with Cap1 12
                    ' gives 2400, while SueldoDiario 150 with Cap1 12 gives 1800.
                    If mTRABAJADOR.SueldoDiario > UMA_EJE * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA_EJE * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AntiguedadAnios = mFINIQUITO.Antiguedad
                    ' Example: Antiguedad 5.5 becomes 6 and 5.3 becomes 5. With rate 200 and
                    ' PrimaAntiguedad 12, six years give 200 × 12 × 6 = 14400.
                    If (AntiguedadAnios - Decimal.Truncate(AntiguedadAnios)) >= 0.49 Then
                        AntiguedadAnios = Decimal.Truncate(AntiguedadAnios) + 1
                    Else
                        AntiguedadAnios = Decimal.Truncate(AntiguedadAnios)
                    End If
                    If mTRABAJADOR.SueldoDiario > UMA_EJE * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA_EJE * 2) * mFINIQUITO.PrimaAntiguedad * AntiguedadAnios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario) * mFINIQUITO.PrimaAntiguedad * AntiguedadAnios
                    End If
                End If
                ' The second test uses the worker's Antiguedad, while the years still come from
                ' the finiquito. When both tests hold, the same result is written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AntiguedadAnios = mFINIQUITO.Antiguedad
                    If (AntiguedadAnios - Decimal.Truncate(AntiguedadAnios)) >= 0.49 Then
                        AntiguedadAnios = Decimal.Truncate(AntiguedadAnios) + 1
                    Else
                        AntiguedadAnios = Decimal.Truncate(AntiguedadAnios)
                    End If
                    If mTRABAJADOR.SueldoDiario > UMA_EJE * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA_EJE * 2) * mFINIQUITO.PrimaAntiguedad * AntiguedadAnios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario) * mFINIQUITO.PrimaAntiguedad * AntiguedadAnios
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 40B takes Cap1. In every case its current Total is added to PGR1 and taxed in
    ''' full. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later in the driver and can overwrite 40B after
    ''' this addition.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If dbo.Item("40B").Capturado = True Then
                dbo.Item("40B").Total = dbo.Item("40B").Cap1
            End If
            dbo.Item("PGR1").Total += dbo.Item("40B").Total

            dbo.Item("40B").Exento = 0.0
            dbo.Item("40B").Gravado = dbo.Item("40B").Total - dbo.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41A takes Cap2 when nonzero, else Cap1, and copies the result into 53E. Whether
    ''' captured or not, its Total is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If dbo.Item("41A").Capturado Then
                If dbo.Item("41A").Cap2 <> 0.0 Then
                    dbo.Item("41A").Total = dbo.Item("41A").Cap2
                Else
                    dbo.Item("41A").Total = dbo.Item("41A").Cap1
                End If
                dbo.Item("53E").Total = dbo.Item("41A").Total
            End If
            dbo.Item("PGR1").Total += dbo.Item("41A").Total

            dbo.Item("41A").Exento = 0.0
            dbo.Item("41A").Gravado = dbo.Item("41A").Total - dbo.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41C is Cap1 days × SueldoDiario. That amount also replaces 40B's Total with a
    ''' fully taxable split, without a second PGR1 addition for 40B. Example: 2 days at 400 give 800
    ''' for both concepts. 41C's own Total is added to PGR1 in every case.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If dbo.Item("41C").Capturado Then

                dbo.Item("41C").Total = dbo.Item("41C").Cap1 * mTRAB.SueldoDiario
                dbo.Item("40B").Total = dbo.Item("41C").Total
                dbo.Item("40B").Exento = 0.0
                dbo.Item("40B").Gravado = dbo.Item("40B").Total - dbo.Item("40B").Exento

            End If
            dbo.Item("PGR1").Total += dbo.Item("41C").Total

            dbo.Item("41C").Exento = 0.0
            dbo.Item("41C").Gravado = dbo.Item("41C").Total - dbo.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44, fully exempt. Captured: the first nonzero of Cap1..Cap3 is the amount.
    ''' Otherwise it is the saldo "54", when present, plus the total of concept 42. EX44 is assigned
    ''' here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it. When both are used, this one has
    ''' to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dbo As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If dbo.Capturado Then
                If dbo.Cap1 <> 0.0 Then
                    dbo.Total = dbo.Cap1
                ElseIf dbo.Cap2 <> 0.0 Then
                    dbo.Total = dbo.Cap2
                ElseIf dbo.Cap3 <> 0.0 Then
                    dbo.Total = dbo.Cap3
                Else
                    dbo.Total = 0.0
                End If
                dbo.Exento = dbo.Total
                mCONCEPTOS.Item("EX44").Total = dbo.Exento
            Else
                ' Without a "54" saldo, Total and Exento keep their earlier values and 42 is added
                ' on top of them.
                If Not (mSALDOS.Item("54") Is Nothing) Then
                    dbo.Total = mSALDOS.Item("54").Saldo
                    dbo.Exento = mSALDOS.Item("54").Saldo
                End If
                dbo.Total += mCONCEPTOS.Item("42").Total
                dbo.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = dbo.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This is the counterpart of the method above, using saldo "54A" and adding its exempt amount
    ''' to EX44 instead of replacing it. Example: 44 exempt 3000 and 44A exempt 3000 leave EX44 at
    ''' 6000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dbo As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If dbo.Capturado Then
                If dbo.Cap1 <> 0.0 Then
                    dbo.Total = dbo.Cap1
                ElseIf dbo.Cap2 <> 0.0 Then
                    dbo.Total = dbo.Cap2
                ElseIf dbo.Cap3 <> 0.0 Then
                    dbo.Total = dbo.Cap3
                Else
                    dbo.Total = 0.0
                End If
                dbo.Exento = dbo.Total
                mCONCEPTOS.Item("EX44").Total += dbo.Exento
            Else
                If Not (mSALDOS.Item("54A") Is Nothing) Then
                    dbo.Total = mSALDOS.Item("54A").Saldo
                    dbo.Exento = mSALDOS.Item("54A").Saldo
                End If
                dbo.Total += mCONCEPTOS.Item("42").Total
                dbo.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += dbo.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45 and mirrors it into 49 with an exempt split. The day count is DVIG when only
    ''' DVIG is nonzero, DNOM when DNOM is nonzero, and 0 when both are zero, plus SEPD and DPEND.
    ''' The exempt limit is one daily base per day. Captured: Cap1 is the amount, all exempt.
    ''' Otherwise it is SueldoDiario × days × a factor chosen by TipoTrabajador's first letter ("S"
    ''' uses ValesDespensaSp), exempt up to the limit.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS
        Dim dboANUAL As CLS_COLLECTION_CONCEPTOS

        Try
            cPERIODO = mPERIODO
            cTRABAJADOR = mTRABAJADOR
            dbo = mCONCEPTOS
            dboANUAL = mANUALES
            Dim DiasVigentes_Incapacidades As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)
            DiasVigentes_Incapacidades += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)
            Dim NumeroDias As Integer
            ' Example: DVIG 15 with DNOM 14 gives 14, and DVIG 15 with DNOM 0 gives 15. The Total
            ' is rounded into the Integer.
            If dbo.Item("DVIG").Total <> 0 And dbo.Item("DNOM").Total = 0 Then NumeroDias = dbo.Item("DVIG").Total Else If (dbo.Item("DVIG").Total = 0 And dbo.Item("DNOM").Total <> 0) Then NumeroDias = dbo.Item("DNOM").Total Else If dbo.Item("DVIG").Total <> 0 And dbo.Item("DNOM").Total <> 0 Then NumeroDias = dbo.Item("DNOM").Total

            NumeroDias = NumeroDias + dbo.Item("SEPD").Total + dbo.Item("DPEND").Total


            Dim UMA_EJE As Double = IIf(dbo.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ExentoMaximo As Double = UMA_EJE * 30
            ' Multiplying by 30 and dividing by 30 cancel out, so the limit is base × days: a base
            ' of 100 and 15 days give 1500.
            ExentoMaximo = ExentoMaximo / 30 * NumeroDias
            Dim TablaFactor As Double
            Dim Pordia As Double = 0.0
            dbo.Item("45").Total = Pordia

            If dbo.Item("45").Capturado Then
                Pordia = dbo.Item("45").Cap1
                dbo.Item("45").Total = Pordia
                dbo.Item("49").Total = dbo.Item("45").Total

                dbo.Item("EX49").Total = Pordia
                dbo.Item("49").Exento = Pordia
                dbo.Item("49").Gravado = dbo.Item("49").Total - dbo.Item("49").Exento
            Else
                If Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then TablaFactor = gPARAMS02.ValesDespensaSp Else TablaFactor = gPARAMS02.ValesDespensaCp
                ' Example: 400 × 15 × 0.1 = 600, under a limit of 1500, so all 600 is exempt. With
                ' a limit of 500, the exempt part would be 500 and Gravado 100.
                Pordia = (cTRABAJADOR.SueldoDiario * NumeroDias) * TablaFactor
                dbo.Item("45").Total = Pordia

                Dim ExentoMonto As Double = IIf(dbo.Item("45").Total <= ExentoMaximo, dbo.Item("45").Total, ExentoMaximo)
                dbo.Item("49").Total = dbo.Item("45").Total
                dbo.Item("EX49").Total = ExentoMonto
                dbo.Item("49").Exento = ExentoMonto
                dbo.Item("49").Gravado = dbo.Item("49").Total - dbo.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 45A, fully taxable and added to PGR1. It is zeroed first and set only when
    ''' captured: Cap2 as an amount, or, for company "003" only, Cap1 prorated by the days worked
    ''' this month. Cap1 results are capped at 30 days of base, rounded to a whole. Worked days are
    ''' DVIG + DVAC + SEPD + DPEND − DAUS + DIASO from the current collection. A non-captured 45A,
    ''' or a Cap1 capture outside "003", stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim opePERIODO As CLS_PERIODO = mPERIODO

            dbo.Item("45A").Total = 0.0
            mTRAB.LoadKardexBasico()


            ' Calendar days of the month of FechaInicial, e.g. 30 for a period starting in a
            ' 30-day month.
            Dim DiasPeriodo As Double = DateTime.DaysInMonth(Year(opePERIODO.FechaInicial), Month(opePERIODO.FechaInicial))
            Dim DiasTotales As Double
            Dim DiasTrabajadosMes As Double
            Dim DiasTrabajadosAcumMes As Double


            DiasTrabajadosMes = dbo.Item("DVIG").Total + dbo.Item("DVAC").Total + dbo.Item("SEPD").Total + dbo.Item("DPEND").Total
            DiasTrabajadosMes -= dbo.Item("DAUS").Total
            DiasTrabajadosMes += dbo.Item("DIASO").Total

            DiasTrabajadosAcumMes = anuales.Item("DVIG").AcumuladoMensual + anuales.Item("DVAC").AcumuladoMensual + anuales.Item("SEPD").AcumuladoMensual + anuales.Item("DPEND").AcumuladoMensual
            DiasTrabajadosAcumMes -= anuales.Item("DAUS").AcumuladoMensual
            DiasTrabajadosAcumMes += anuales.Item("DIASO").AcumuladoMensual

            DiasTotales = DiasTrabajadosMes + DiasTrabajadosAcumMes

            Dim ExentoMaximo As Double
            Dim UMA_EJE As Double = IIf(dbo.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ExentoMaximo = UMA_EJE * 30
            ' Math.Round to zero places rounds halves to even: 103.75 × 30 = 3112.5 becomes 3112.
            ExentoMaximo = Math.Round(ExentoMaximo, 0)

            If dbo.Item("45A").Capturado Then
                If dbo.Item("45A").Cap2 <> 0.0 Then
                    dbo.Item("45A").Total = dbo.Item("45A").Cap2
                Else
                    If mTRAB.ClaveCompania.Trim = "003" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            ' Example: Cap1 600 with 20 worked days gives 600 / 30 × 20 = 400
                            ' under category C. In other categories, a 31-day month gives 600 / 31
                            ' × 20 ≈ 387.10.
                            dbo.Item("45A").Total = (dbo.Item("45A").Cap1 / 30) * DiasTrabajadosMes
                        Else
                            dbo.Item("45A").Total = (dbo.Item("45A").Cap1 / DiasPeriodo) * DiasTrabajadosMes
                        End If
                    End If
                    If dbo.Item("45A").Total > ExentoMaximo Then dbo.Item("45A").Total = ExentoMaximo
                End If
            Else

            End If

            dbo.Item("PGR1").Total += dbo.Item("45A").Total

            dbo.Item("45A").Exento = 0.0
            dbo.Item("45A").Gravado = dbo.Item("45A").Total - dbo.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 49Y. Captured: the first nonzero of Cap1..Cap3. Otherwise saldo "64" when present, else
    ''' Total keeps its earlier value. No exempt split or PGR1 addition is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dbo As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            Dim colCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dbo.Capturado Then
                If dbo.Cap1 <> 0 Then
                    dbo.Total = dbo.Cap1
                ElseIf dbo.Cap2 <> 0 Then
                    dbo.Total = dbo.Cap2
                ElseIf dbo.Cap3 <> 0 Then
                    dbo.Total = dbo.Cap3
                Else
                    dbo.Total = 0
                End If
            Else
                If Not (mSALDOS.Item("64") Is Nothing) Then
                    dbo.Total = mSALDOS.Item("64").Saldo
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only a captured 49Z is set, from the first nonzero of Cap1..Cap3. Otherwise it keeps its
    ''' earlier Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dboCON As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            Dim colCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dboCON.Capturado Then
                If dboCON.Cap1 <> 0 Then
                    dboCON.Total = dboCON.Cap1
                ElseIf dboCON.Cap2 <> 0 Then
                    dboCON.Total = dboCON.Cap2
                ElseIf dboCON.Cap3 <> 0 Then
                    dboCON.Total = dboCON.Cap3
                Else
                    dboCON.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' This Overridable step hands all inputs and the AplicaPagoSubs flag to
    ''' CalculaISRFiniquitoIncisoC and reports any exception from it. A derived class can replace
    ''' the whole step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' 53 takes Cap1 when captured. Otherwise it copies the total of 45, floored at 0, so
            ' p_45_ValesDespensa_FIN must run first, as it does in the driver.
            If dbo.Item("53").Capturado Then dbo.Item("53").Total = dbo.Item("53").Cap1 Else If dbo.Item("45").Total < 0 Then dbo.Item("53").Total = 0 Else dbo.Item("53").Total = dbo.Item("45").Total
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 54B. Captured: the first nonzero of Cap1..Cap3. Otherwise, only when saldo "54" exists:
    ''' saldo 54 + saldo 54A (0 when missing) + twice the total of 42 − the annual accumulation of
    ''' 54B. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim acumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim dboCON As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim colCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dboCON.Capturado Then
                If dboCON.Cap1 <> 0 Then
                    dboCON.Total = dboCON.Cap1
                ElseIf dboCON.Cap2 <> 0 Then
                    dboCON.Total = dboCON.Cap2
                ElseIf dboCON.Cap3 <> 0 Then
                    dboCON.Total = dboCON.Cap3
                Else
                    dboCON.Total = 0
                End If
            Else
                If Not (mSALDOS.Item("54") Is Nothing) Then dboCON.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + (colCON.Item("42").Total * 2) - acumuladoAnual
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 58, zeroed first. Captured: Cap1. Otherwise it is set only while DVIG is
    ''' nonzero, in one of three ways. It can be the fixed gPARAMS02.CuotaSindicalMonto. For
    ''' category S at company "003", it is 3% of SueldoDiario per DNOM day. For category S at
    ''' company "009" with DNOM days, it is twice the fixed amount minus what 58A accumulated this
    ''' month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim dbo_con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dbo_per As CLS_PERIODO = mPERIODO
            Dim dbo_tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbo_anu As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim UMA_EJE As Double = IIf(dbo_con.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            dbo_con.Item("58").Total = 0.0
            If dbo_con.Item("58").Capturado = True Then
                dbo_con.Item("58").Total = dbo_con.Item("58").Cap1
            Else
                If dbo_con.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so the fixed amount applies in either of two
                    ' cases. One is category S with a nonzero CuotaSindicalMonto and a company
                    ' outside the listed keys. The other, on its own, is company "005" with
                    ' ClaveSucursal other than "005", whatever the category.
                    If dbo_tra.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0 And _
                        (dbo_tra.ClaveCompania.Trim <> "001" And dbo_tra.ClaveCompania.Trim <> "002" And dbo_tra.ClaveCompania.Trim <> "003" And dbo_tra.ClaveCompania.Trim <> "004" And dbo_tra.ClaveCompania.Trim <> "006" And dbo_tra.ClaveCompania.Trim <> "012" And dbo_tra.ClaveCompania.Trim <> "009") Or (dbo_tra.ClaveCompania.Trim = "005" And dbo_tra.ClaveSucursal.Trim <> "005") Then
                        dbo_con.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf dbo_tra.CategoriaFactor.Trim = "S" Then
                        ' Example for "003": 400 × 0.03 × 15 = 180.
                        If dbo_tra.ClaveCompania.Trim = "003" Then dbo_con.Item("58").Total = dbo_tra.SueldoDiario * 0.03 * dbo_con.Item("DNOM").Total
                        If dbo_tra.ClaveCompania.Trim = "009" And dbo_con.Item("DNOM").Total > 0 Then dbo_con.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - dbo_anu.Item("58A").AcumuladoMensual
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only companies "009" and "012", category S and at least one DNOM day get 58A. A captured 58A
    ''' takes Cap1. Otherwise the charge tops this month's accumulation up to 69: with 40 already
    ''' taken it is 29. At 69 or more, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR

            If oTrab.ClaveCompania.Trim = "009" Or oTrab.ClaveCompania.Trim = "012" Then
                If oTrab.CategoriaFactor.Trim = "S" And dbo.Item("DNOM").Total >= 1 Then
                    If dbo.Item("58A").Capturado = True Then
                        dbo.Item("58A").Total = dbo.Item("58A").Cap1
                    Else
                        If anuales.Item("58A").AcumuladoMensual < 69 Then
                            dbo.Item("58A").Total = 69 - anuales.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same rule as 58A with a monthly ceiling of 5: an accumulation of 2 gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR

            If oTrab.ClaveCompania.Trim = "009" Or oTrab.ClaveCompania.Trim = "012" Then
                If oTrab.CategoriaFactor.Trim = "S" And dbo.Item("DNOM").Total >= 1 Then
                    If dbo.Item("58B").Capturado = True Then
                        dbo.Item("58B").Total = dbo.Item("58B").Cap1
                    Else
                        If anuales.Item("58B").AcumuladoMensual < 5 Then
                            dbo.Item("58B").Total = 5 - anuales.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 66 only when concept 56 has a nonzero total, otherwise 0. Captured: the first nonzero
    ''' of Cap1..Cap3, or 0 when all are zero. Not captured: gPARAMS02.PolizaSeguroInfonavit minus
    ''' the bimonthly accumulation, and 0 once the accumulation reaches it. Example: a policy of 250
    ''' with 100 accumulated gives 150. The driver calls it after d_56_CreditoInfonavit, and only
    ''' with DVIG above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            If Not (dbo.Item("56").Total = 0) Then
                If dbo.Item("66").Capturado Then
                    If dbo.Item("66").Cap1 <> 0.0 Then
                        dbo.Item("66").Total = dbo.Item("66").Cap1
                    ElseIf dbo.Item("66").Cap2 <> 0.0 Then
                        dbo.Item("66").Total = dbo.Item("66").Cap2
                    ElseIf dbo.Item("66").Cap3 <> 0.0 Then
                        dbo.Item("66").Total = dbo.Item("66").Cap3
                    Else
                        dbo.Item("66").Total = dbo.Item("66").Cap1
                    End If
                Else
                    If anuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        dbo.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - anuales.Item("66").AcumuladoBimestral
                    Else
                        dbo.Item("66").Total = 0
                    End If
                End If
            Else
                dbo.Item("66").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Only a captured 99 is set, to Cap1. Otherwise its Total is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS

        Try

            dbo = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            If dbo.Item("99").Capturado = True Then
                dbo.Item("99").Total = dbo.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DINCAP to Cap1 when captured. Otherwise it counts absence rows of type 'I' within a
    ''' window: the cut dates when TipoCorteIncapacidades is "A", else the period dates. The window
    ''' starts at FechaUltimoMov instead when that date falls inside it. Each row counts as one day,
    ''' and no absence table gives 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim dbo_gra As Integer
            Dim dbo_exc As Integer

            Dim colTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO


            dbo_gra = 0
            dbo_exc = 0

            If dbo.Item("DINCAP").Capturado = True Then
                dbo.Item("DINCAP").Total = dbo.Item("DINCAP").Cap1

            Else

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = cPERIODO.FechaCorteInicial
                    FechaFinal = cPERIODO.FechaCorteFinal
                Else
                    FechaInicial = cPERIODO.FechaInicial
                    FechaFinal = cPERIODO.FechaFinal
                End If

                ' Example: a window from the 1st to the 15th with FechaUltimoMov on the 10th
                ' counts incapacity rows from the 10th to the 15th only.
                If colTRA.FechaUltimoMov >= FechaInicial And colTRA.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = colTRA.FechaUltimoMov
                End If
                Dim drINCAP() As DataRow
                Dim dtINCAP As DataTable
                Dim qINCAP As String
                Dim Dias_Incapacidades As Integer = 0

                dtINCAP = colTRA.GetAusentismos
                If dtINCAP IsNot Nothing Then
                    qINCAP = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    drINCAP = dtINCAP.Select(qINCAP)
                    Dias_Incapacidades = drINCAP.Length
                End If

                dbo.Item("DINCAP").Total = Dias_Incapacidades
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DIASF to Cap1 when captured. Otherwise, only when gPARAMS02.PagoVigencia is "NO", it
    ''' counts every row of gdtFALTAS whose cve146 matches the worker's key. The count is capped at
    ''' 6 for ClaveTipoNomina "1" and stored in both Cap1 and Total. In any other case DIASF keeps
    ''' its earlier values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasFalta As Integer = 0
            If dbo.Item("DIASF").Capturado Then
                dbo.Item("DIASF").Total = dbo.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = cPERIODO.FechaCorteInicial
                        FechaFinal = cPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = cPERIODO.FechaInicial
                        FechaFinal = cPERIODO.FechaFinal
                    End If

                    If cTRABAJADOR.FechaUltimoMov >= FechaInicial And cTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Single quotes in the key are doubled so the filter expression stays valid.
                    Dim Guardar As String = "(cve146='" & Replace(cTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    Dim drFALTA() As DataRow
                    drFALTA = gdtFALTAS.Select(Guardar)
                    DiasFalta = drFALTA.Length
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then DiasFalta = 6

                    dbo.Item("DIASF").Cap1 = DiasFalta
                    dbo.Item("DIASF").Total = DiasFalta

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVIG to Cap1 when captured or nonzero. Otherwise it is the worker's DiasTrabajados
    ''' minus DVAC. DiasTrabajados is replaced by 15 when all hold: PagoConfianza, TipoTrabajador
    ''' not "SA", IsMesFin, Dias ≥ 15 and DiasTrabajados &gt; 15. The result is floored at 0, so
    ''' DVAC must already be set. Example: 16 days worked and 3 DVAC give 15 − 3 = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                                                         mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                                                                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim dbo As CLS_COLLECTION_CONCEPTOS


        Dim DiasTrabajados As Integer = 0
        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            dbo = mCONCEPTOS

            If dbo.Item("DVIG").Cap1 <> 0.0 Or dbo.Item("DVIG").Capturado Then
                dbo.Item("DVIG").Total = dbo.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If Not cTRABAJADOR.TipoTrabajador.Trim = "SA" And cPERIODO.IsMesFin Then
                        If cPERIODO.Dias >= 15 And cTRABAJADOR.DiasTrabajados > 15 Then
                            dbo.Item("DVIG").Total = 15 - dbo.Item("DVAC").Total
                        Else
                            dbo.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - dbo.Item("DVAC").Total
                        End If
                    Else
                        dbo.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - dbo.Item("DVAC").Total
                    End If
                Else
                    dbo.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - dbo.Item("DVAC").Total
                End If
            End If
            If dbo.Item("DVIG").Total < 0 Then dbo.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal and stores the count in DAUS. It then subtracts the count from DVIG, floored
    ''' at 0, so DVIG must be set beforehand, and a second call would subtract again. Example: DVIG
    ''' 15 with 4 such rows gives DAUS 4 and DVIG 11.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim MesAnterior As Integer = CInt(cPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim AñoEvaluado As Integer = cPERIODO.FechaCorteFinal.Year.ToString
            If MesAnterior <= 0 Then MesAnterior = 12 : AñoEvaluado -= 1

            FechaInicial = New Date(AñoEvaluado, MesAnterior, 23)
            FechaFinal = New Date(cPERIODO.FechaCorteFinal.Year, cPERIODO.FechaCorteFinal.Month, 22)

            Dim drAUS() As DataRow
            Dim dtAUS As DataTable
            Dim qAUS As String
            Dim Faltas As Integer
            dtAUS = cTRABAJADOR.GetAusentismos

            If dtAUS IsNot Nothing Then
                qAUS = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                drAUS = dtAUS.Select(qAUS)
                Faltas = drAUS.Length
            End If
            dbo.Item("DAUS").Total = 0
            dbo.Item("DAUS").Total = Faltas
            dbo.Item("DVIG").Total -= dbo.Item("DAUS").Total

            If dbo.Item("DVIG").Total < 0 Then dbo.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net TOTA = PERC − DEDU to whole units and books the difference in REDO. REDO is
    ''' also added to DEDU, so PERC − DEDU still equals TOTA. Example: 8500.40 gives TOTA 8500 and
    ''' REDO 0.40, and 8500.60 gives 8501 and REDO −0.40. A tie such as 8500.50 rounds to even,
    ''' giving 8500.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            dbo.Item("TOTA").Total = dbo.Item("PERC").Total - dbo.Item("DEDU").Total

            Dim A As Double = System.Math.Round(dbo.Item("TOTA").Total, 0)
            Dim REDONDEO As Double = dbo.Item("TOTA").Total - A
            ' Rounding the difference to two places strips floating-point noise left by the
            ' subtraction.
            REDONDEO = System.Math.Round(REDONDEO, 2)

            dbo.Item("REDO").Total = REDONDEO
            dbo.Item("TOTA").Total = A
            dbo.Item("DEDU").Total += dbo.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs EXENTOS_INDEMNIZACION_G_ under its own error handler. The driver calls it right after
    ''' concepts 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole finiquito for one worker. Day counters come first because pay concepts read
    ''' them. Then come perceptions, fnAplicaPercepciones and the PERC, EXEN and PGR1 steps.
    ''' Deductions follow, starting with fnAplicaSaldoSyDeducciones and the d_51 step with the
    ''' finiquito's AplicaPagoSubs, then provisions, then PERC and DEDU again. The routines in this
    ''' class catch their own errors, so the outer handler only sees what escapes the others.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 mSALDOS As CLS_SALDOS_COLLECTION, _
                                 mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try

            'CAPTURADOS

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASR_DiasRetardo(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            c_DIASS_DiasSuspendido(mTRABAJADOR,
                       mPERIODO,
                       mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR,
                      mPERIODO,
                      mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DVAC is counted before DVIG because the DVIG calculation subtracts it.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR,
                      mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR,
              mPERIODO,
              mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR,
              mPERIODO,
              mCONCEPTOS)

            ' c_SEPD_SeptimoDia only runs for a SEMANAL period whose TipoNomina is not "6".
            ' Otherwise SEPD keeps whatever value it already had.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PERCEPCIONES

            p_01_Sueldo(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR,
              mPERIODO,
              mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR,
              mPERIODO,
              mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR,
                   mPERIODO,
                   mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR,
                   mPERIODO,
                   mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR,
                       mPERIODO,
                       mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR,
                     mPERIODO,
                     mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR,
                     mPERIODO,
                     mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR,
              mPERIODO,
              mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR,
               mPERIODO,
               mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                         mPERIODO,
                         mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                         mPERIODO,
                         mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR,
                      mPERIODO,
                      mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A reseeds concept 21 and DVAC, so it must stay before p_21_PRIMA_VACACIONAL_FIN_.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR,
                 mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR,
                mPERIODO,
                mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR,
                 mPERIODO,
                 mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)

            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR,
                  mPERIODO,
                  mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR,
                  mPERIODO,
                  mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR,
                  mPERIODO,
                  mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR,
                     mPERIODO,
                     mCONCEPTOS)

            ' mANUALES supplies this year's exempt EX30, which reduces the aguinaldo exemption
            ' limit.
            p_30_AguinaldoProporcion(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS,
                                     mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR,
                           mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                        mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                        mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                        mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                      mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                        mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B has added its Total to PGR1, and may replace 40B's Total and
            ' split without a further PGR1 addition.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                      mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                       mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                       mANUALES, mSALDOS, mHORAsEXTRAS)


            p_42_FondoAhorro(mTRABAJADOR,
                 mPERIODO,
                 mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS, "F")


            p_43_ValesGasolina_(mTRABAJADOR,
                         mPERIODO,
                         mCONCEPTOS)


            p_45_ValesDespensa_FIN(mTRABAJADOR,
                         mPERIODO,
                     mCONCEPTOS,
                         mANUALES,
                         mSALDOS,
                         mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR,
                       mPERIODO,
                       mCONCEPTOS,
                       mANUALES,
                       mSALDOS,
                       mHORAsEXTRAS)




            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR,
                 mPERIODO,
                 mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is computed here, before EXEN and PGR1, and a second time in the totals section
            ' after all deduction and provision steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                    mPERIODO,
                    mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                                            mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mSALDOS)

            d_52_Imss(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS, "F")


            d_53_VALES_DESPENSA_FIN(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR,
               mPERIODO,
               mCONCEPTOS, mSALDOS, mANUALES)


            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_66_SEGURO_VIVIENDA_FIN_ further down also requires DVIG above 0, and it reads
            ' concept 56's total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS,
                    mANUALES,
                    mSALDOS,
                    mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS,
                                mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR,
                       mPERIODO,
                       mCONCEPTOS)



            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_99_SobreGiroFin_(mTRABAJADOR,
                          mPERIODO,
                         mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR,
                mPERIODO,
                mCONCEPTOS)

            'PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTALES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
            mPERIODO,
            mCONCEPTOS)

        Catch ex As Exception
            ' An error escaping a called routine stops the remaining steps, and values already
            ' written stay in mCONCEPTOS.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
