' Payroll formulas for one worker and period that read and update concept entries keyed by short
' codes, each with Capturado, Cap1, Total, Exento and Gravado. Most routines take a captured
' amount when flagged, split the total into exempt and taxable parts and add it to the PGR1 or
' PGR2 accumulator. The overtime routine groups time records by week and divides hours into double
' and triple. Private helpers price each kind and return total, exempt, taxable and running exempt
' amounts, capped weekly against multiples of the minimum wage. The public routines never assign
' their Object result, so results live only in the collection.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.ESPIRIT.RECIBONOMINA
Imports LORVAVEX.ESPIRIT.DATA

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pending days: captured days in DPEND.Cap1 are paid at the daily wage. Otherwise, for payroll
    ''' types other than "6", days owed to a worker hired or rehired in the previous period without
    ''' pay are derived from dates. The result goes into concept 05 and is added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' Zeroed first so that DPEND ends at 0 when neither branch applies. Concept 05 is
                ' not reset here, so its prior total still flows into PGR1 below.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then

                    ' A captured zero counts as no capture and leaves both concepts untouched.
                    ' Example: Cap1 = 3 and a daily wage of 200 give 05.Cap1 = 3 and 05.Total =
                    ' 600.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario()
                    End If
                ElseIf mPERIODO.TipoNomina.ToString.Trim <> "6" Then

                    ' Applies only when nothing was paid in the previous period and the last
                    ' movement is A or R. And/Or here do not short-circuit, so every operand is
                    ' evaluated.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' The movement must fall inside the previous period, with both ends
                        ' inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Days from the movement date to the start of this period. Example: a
                            ' movement on the 10th and a period starting on the 16th give 6 days.
                            ' A date after the period start gives a negative value, which is
                            ' clamped to 0 next.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario()

                        End If
                    End If
                End If


                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("05").Total
                End With

                ' Concept 05 is always fully taxable: Exento is 0 and Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With


        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so later formulas still run
            ' with whatever partial values were already written.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)

        End Try

    End Function 'p_05_DIAS_PENDIENTES_


    ''' <summary>
    ''' Infonavit refund: uses the captured amount when present, otherwise keeps the existing total,
    ''' and marks it fully exempt. Unlike the other concepts here, it is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If (.Item("06").Capturado) Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)

        End Try

    End Function 'p_06_RembolsoInfonavit

    ''' <summary>
    ''' A flagged capture replaces the total. The total is then added to PGR1 and reported as fully
    ''' taxable. Without capture, the existing Total is kept and still added.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)

        End Try

    End Function 'p_07_CompensacionRET


    ''' <summary>
    ''' Same pattern as p_07_CompensacionRET, applied to concept 08: optional captured override,
    ''' addition to PGR1, all taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)

        End Try

    End Function 'p_08_CompensacionEXT

    ''' <summary>
    ''' Concept 08A is reset, then set from capture or derived as 16 times the zone minimum wage
    ''' minus concept 31's total. It feeds PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim SalarioZonificado As Double
                    Dim Total As Double
                    SalarioZonificado = gPARAMS02.SalarioMinimoZona()
                    Total = SalarioZonificado * 16

                    ' Example: a zone minimum of 100 gives 1600; with concept 31 at 1000, 08A
                    ' becomes 600. When concept 31 is 0, 08A stays 0 instead of taking the full
                    ' 1600. A concept 31 above 1600 yields a negative total.
                    If (.Item("31").Total <> 0) Then
                        .Item("08A").Total = Total - .Item("31").Total
                    End If


                End If


                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)

        End Try

    End Function 'p_08A_CompensacionCCT

    ''' <summary>
    ''' Calculo de horas extra 
    ''' </summary>
    ''' <remarks>
    ''' se debe que pasar la declaración del método como virtual
    ''' para que que las sobrecargadas puedan omitirlo
    ''' </remarks>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' With no time records, the routine returns before touching any concept.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mtra As CLS_TRABAJADORc = mTRABAJADOR
                ' Only 10, EX10 and 11 are zeroed. 10C, 17, 18, EX17, EX18, PGR1 and EXEN keep
                ' earlier values and only receive additions below.
                mConceptos_.Item("10").Total = 0
                mConceptos_.Item("EX10").Total = 0
                mConceptos_.Item("11").Total = 0

                Dim D_Semana As Integer
                Dim AcumEx As Double = 0
                Dim movsdto As CLS_TIEMPoEXTRA
                Dim HoraExtras As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                Dim i As Integer = 0
                ' First pass: merges consecutive records of the same week into one object keyed by
                ' the week number as text, summing every hour and day field. Only the previous
                ' record's week is compared, so records of one week must arrive together. After
                ' the loop, i holds the count of raw records.
                For Each Horas As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    i += 1
                    ' D_Semana starts at 0, so the first record always opens a new week object
                    ' unless its week is 0.
                    If Horas.Semana <> D_Semana Then
                        movsdto = New CLS_TIEMPoEXTRA
                        movsdto.ClaveConcepto = Horas.Semana.ToString
                    Else
                        movsdto = HoraExtras(Horas.Semana.ToString)
                    End If

                    movsdto.DescansoActuales += Horas.DescansoActuales
                    movsdto.DescansoAnteriores += Horas.DescansoAnteriores
                    movsdto.DescansoTotal += Horas.DescansoTotal

                    movsdto.FestivoActual += Horas.FestivoActual
                    movsdto.FestivoAnteriores += Horas.FestivoAnteriores
                    movsdto.FestivoTotal += Horas.FestivoTotal

                    movsdto.HorasExtraActuales += Horas.HorasExtraActuales
                    movsdto.HorasExtraAnteriores += Horas.HorasExtraAnteriores
                    movsdto.HorasExtraTotales += Horas.HorasExtraTotales
                    movsdto.HorasExtra_fijas += Horas.HorasExtra_fijas
                    movsdto.ClavePeriodo = Horas.ClavePeriodo
                    movsdto.Semana = Horas.Semana

                    HoraExtras.Add(movsdto)
                    D_Semana = Horas.Semana
                Next

                D_Semana = 0
                Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mtra, mPERIODO)
                Dim MontoMinimoConCategoria As Double
                Dim nExentos As Integer
                Dim nRegistros As Double
                Dim Puntero As Integer
                Dim Pexdobles As Integer
                Dim MontoExento As Double
                For Each Horas As CLS_TIEMPoEXTRA In HoraExtras
                    ' Weekly exempt cap is 10 times the minimum wage for categories starting with
                    ' Q and 5 times otherwise. It is recomputed for each week, so an unused cap
                    ' never carries over. Example: a minimum of 200 and category W give 1000.
                    nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    MontoMinimoConCategoria = SalarioMinimoGeneral * nExentos


                    ' AcumEx, the exempt amount already granted this week, restarts when the week
                    ' changes.
                    If Horas.Semana <> D_Semana Then
                        AcumEx = 0
                    End If
                    ' The helpers receive the raw record count as their nExentos argument.
                    nRegistros = i
                    ' Overtime up to 9 hours (18 for Q categories) is paid double and the rest
                    ' triple. Example: 12 hours in a non-Q category give 9 double and 3 triple; 6
                    ' hours give 6 double and 0 triple. The += adds onto any value the grouped
                    ' object already holds.
                    Pexdobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    Puntero = Pexdobles

                    Horas.HorasExtraDobles += IIf(Horas.HorasExtraActuales >= Puntero, Puntero, Horas.HorasExtraActuales)
                    Horas.HorasExtraTriples += IIf(Horas.HorasExtraActuales >= Puntero,
                                                   Horas.HorasExtraActuales - Puntero, 0)

                    If Not movsdto.IsSemanaTrunca() Then
                        ' Double hours are priced by the helper. Index 0 is the amount, 1 the
                        ' exempt part, 2 the taxable part, and 3 the running exempt total
                        ' including AcumEx.
                        Dim Dobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas.HorasExtraDobles, 0, nRegistros, AcumEx)

                        mConceptos_.Item("10").Cap1 += Horas.HorasExtraDobles
                        mConceptos_.Item("10").Total += Dobles(0)
                        AcumEx += Dobles(3)
                        MontoExento = Dobles(1)
                        ' If the exempt part reaches the remaining cap, only the cap is exempted
                        ' and the cap is exhausted for the rest of the week. Otherwise the
                        ' helper's exempt amount is used, its taxable part goes to PGR1, and the
                        ' cap shrinks, never below 0. Gravado is recomputed as Total minus Exento
                        ' either way.
                        If MontoExento >= MontoMinimoConCategoria Then
                            mConceptos_.Item("EX10").Total += MontoMinimoConCategoria
                            mConceptos_.Item("10").Exento += MontoMinimoConCategoria
                            mConceptos_.Item("10").Gravado = mConceptos_.Item("10").Total - mConceptos_.Item("10").Exento
                            MontoMinimoConCategoria = 0
                        Else
                            mConceptos_.Item("EX10").Total += Dobles(1)
                            mConceptos_.Item("PGR1").Total += Dobles(2)
                            mConceptos_.Item("10").Exento += Dobles(1)
                            mConceptos_.Item("10").Gravado = mConceptos_.Item("10").Total - mConceptos_.Item("10").Exento
                            MontoMinimoConCategoria -= Dobles(1)
                            MontoMinimoConCategoria = IIf(MontoMinimoConCategoria <= 0, 0, MontoMinimoConCategoria)
                        End If

                        ' Triple hours carry no exemption: their whole amount goes to concept 11's
                        ' total, PGR1 and Gravado.
                        Dim Triples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas.HorasExtraTriples)

                        mConceptos_.Item("11").Cap1 += Horas.HorasExtraTriples
                        mConceptos_.Item("11").Total += Triples(0)
                        mConceptos_.Item("PGR1").Total += Triples(2)
                        mConceptos_.Item("11").Exento = 0
                        mConceptos_.Item("11").Gravado = mConceptos_.Item("11").Total - mConceptos_.Item("11").Exento

                        ' Holiday pay is priced from days rather than hours. Its exemption is
                        ' drawn from the same weekly cap, already reduced by double hours.
                        Dim Festivo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas.FestivoActual, 0, nRegistros, AcumEx)

                        mConceptos_.Item("17").Cap1 += Horas.FestivoActual
                        mConceptos_.Item("17").Total += Festivo(0)

                        AcumEx += Festivo(1)
                        MontoExento = Festivo(1)
                        ' When the exempt part meets or exceeds the remaining cap, the leftover
                        ' cap is exempted. If the cap is already 0 and the holiday total is
                        ' nonzero, a token 0.01 is recorded as exempt instead.
                        If MontoExento >= MontoMinimoConCategoria Then
                            If MontoMinimoConCategoria > 0 Then
                                mConceptos_.Item("EX17").Total += MontoMinimoConCategoria
                                mConceptos_.Item("17").Exento += MontoMinimoConCategoria
                                mConceptos_.Item("17").Gravado = mConceptos_.Item("17").Total - mConceptos_.Item("17").Exento
                                MontoMinimoConCategoria = 0
                            Else
                                If (mConceptos_.Item("17").Total <> 0) Then

                                    mConceptos_.Item("EX17").Total += 0.01
                                    mConceptos_.Item("17").Exento += 0.01
                                    mConceptos_.Item("17").Gravado = mConceptos_.Item("17").Total - mConceptos_.Item("17").Exento
                                    MontoMinimoConCategoria = 0

                                End If
                            End If
                        Else
                            ' Below the cap, a nonzero exempt amount is granted in full and
                            ' subtracted from the cap, floored at 0.
                            If (MontoExento <> 0) Then
                                mConceptos_.Item("EX17").Total += MontoExento
                                mConceptos_.Item("17").Exento += MontoExento
                                mConceptos_.Item("17").Gravado = mConceptos_.Item("17").Total - mConceptos_.Item("17").Exento
                                MontoMinimoConCategoria -= MontoExento
                                MontoMinimoConCategoria = IIf(MontoMinimoConCategoria <= 0, 0, MontoMinimoConCategoria)
                            Else
                                If (mConceptos_.Item("17").Total <> 0) And MontoExento > 0 Then
                                    mConceptos_.Item("EX17").Total += 0.01
                                    mConceptos_.Item("17").Exento += 0.01
                                    mConceptos_.Item("17").Gravado = mConceptos_.Item("17").Total - mConceptos_.Item("17").Exento
                                    MontoMinimoConCategoria = 0
                                End If
                            End If
                        End If

                        ' Rest-day pay uses the same capping as double hours. Its taxable part is
                        ' added to PGR1 only in the under-cap branch.
                        Dim Descanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas.DescansoActuales, 0, nRegistros, AcumEx)


                        mConceptos_.Item("18").Cap1 += Horas.DescansoActuales
                        mConceptos_.Item("18").Total += Descanso(0)
                        AcumEx += Descanso(1)
                        MontoExento = Descanso(1)
                        If MontoExento >= MontoMinimoConCategoria Then
                            mConceptos_.Item("EX18").Total += MontoMinimoConCategoria
                            mConceptos_.Item("18").Exento += MontoMinimoConCategoria
                            mConceptos_.Item("18").Gravado = mConceptos_.Item("18").Total - mConceptos_.Item("18").Exento
                            MontoMinimoConCategoria = 0
                        Else
                            mConceptos_.Item("EX18").Total += Descanso(1)
                            mConceptos_.Item("PGR1").Total += Descanso(2)
                            mConceptos_.Item("18").Exento += Descanso(1)
                            mConceptos_.Item("18").Gravado = mConceptos_.Item("18").Total - mConceptos_.Item("18").Exento
                            MontoMinimoConCategoria -= Descanso(1)
                            MontoMinimoConCategoria = IIf(MontoMinimoConCategoria <= 0, 0, MontoMinimoConCategoria)
                        End If


                        ' Fixed overtime hours go to concept 10C. The exempt part is added to EX10
                        ' and the taxable part to PGR1 without consulting the weekly cap variable;
                        ' the helper itself caps against AcumEx.
                        Dim HrsFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Horas.HorasExtra_fijas, 0, nRegistros, AcumEx)

                        mConceptos_.Item("10C").Cap1 += Horas.HorasExtra_fijas
                        mConceptos_.Item("10C").Total += HrsFijas(0)
                        mConceptos_.Item("EX10").Total += HrsFijas(1)
                        mConceptos_.Item("PGR1").Total += HrsFijas(2)
                        mConceptos_.Item("10C").Exento += HrsFijas(1)
                        mConceptos_.Item("10C").Gravado = mConceptos_.Item("10C").Total - mConceptos_.Item("10C").Exento
                        AcumEx += HrsFijas(3)

                        ' D_Semana is updated only for weeks that pass the truncated-week check.
                        D_Semana = Horas.Semana
                    End If
                Next

                ' Adds the three exempt accumulators into EXEN. EXEN is not reset here, so these
                ' sums land on top of its prior value.
                mConceptos_.Item("EXEN").Total += mConceptos_.Item("EX10").Total
                mConceptos_.Item("EXEN").Total += mConceptos_.Item("EX17").Total
                mConceptos_.Item("EXEN").Total += mConceptos_.Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

        End Try
    End Function 'p_10_HORAS_EXTRAS_

    ''' <summary>
    ''' Triple-time pay is daily wage / 8 × 3 × hours, all taxable. Example: a daily wage of 400 and
    ''' 2 hours give 300 at indexes 0 and 2, with exempt index 1 at 0. Zero or negative hours return
    ''' four zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim Ext(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Ext(0) = .SueldoDiario / 8 * 3 * Horas
                    Ext(2) = Ext(0) ' toda triples a gravado
                    Ext(2) = Ext(0)
                End If

                ' The result is assigned only after the calculation. An exception therefore leaves
                ' the function returning Nothing, and the caller's indexing then raises inside the
                ' caller's own Try.
                SUB_HORAS_EXTRAS_TRIPLES_01_ = Ext

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function 'SUB_HORAS_EXTRAS_TRIPLES_


    ''' <summary>
    ''' Double-time pay for a week's double hours is the hourly wage (daily / 8) × 2 × hours. The
    ''' exempt part is bounded by the category cap and by what the week has already exempted, passed
    ''' in as AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer,
                                              ByVal AcumEx As Double) As Double()

        Dim Ext() As Double = {0, 0, 0, 0, 0}

        Try

            With mTRABAJADOR
                If (Horas > 0) Then
                    Dim VecesSalarioMinimoGeneral As Double
                    Dim SalarioMinimoGeneral As Double
                    Dim MontoMinimoConCategoria As Double

                    SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    VecesSalarioMinimoGeneral = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    MontoMinimoConCategoria = SalarioMinimoGeneral * VecesSalarioMinimoGeneral

                    Ext(0) = .SueldoDiario() / 8 * 2 * Horas
                    ' Workers at or below the minimum wage get the whole amount exempt and nothing
                    ' taxable. Otherwise half is exempt up to the cap and the rest is taxable.
                    ' Example: daily 400, minimum 200, non-Q cap 1000 and 5 hours give an amount
                    ' of 500, split 250 exempt and 250 taxable.
                    If .SueldoDiario() <= SalarioMinimoGeneral Then
                        Ext(1) = Ext(0)
                        Ext(3) = Ext(0)
                    Else
                        If Ext(0) / 2 <= MontoMinimoConCategoria Then
                            Ext(1) = Ext(0) / 2
                            Ext(2) = Ext(0) / 2

                            Ext(3) = Ext(0) / 2
                        Else
                            Ext(1) = MontoMinimoConCategoria
                            Ext(2) = Ext(0) - MontoMinimoConCategoria
                            Ext(3) = MontoMinimoConCategoria
                        End If
                    End If
                    ' Applies the weekly running total. If prior exempt plus this exempt exceeds
                    ' the cap, exempt becomes what is left of the cap (not below 0) and index 3 is
                    ' pinned at the cap. Example: AcumEx 900 plus 250 more gives exempt 100 and
                    ' index 3 of 1000; the taxable index keeps its earlier value.
                    If (AcumEx + Ext(3)) > MontoMinimoConCategoria Then
                        Ext(1) = MontoMinimoConCategoria - AcumEx
                        If Ext(1) < 0 Then Ext(1) = 0
                        Ext(3) = MontoMinimoConCategoria
                    Else
                        Ext(3) = AcumEx + Ext(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_DOBLES_P_ = Ext

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function 'SUB_HORAS_EXTRAS_DOBLES_P_

    ''' <summary>
    ''' Fixed overtime is priced like double hours, but the daily wage is divided by 7 and the cap
    ''' is always 5 minimum wages, whatever the category. Example: daily 350 and 4 hours give 350 /
    ''' 7 × 2 × 4 = 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim Ext() As Double = {0, 0, 0, 0, 0}

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimoGeneral As Double
                    Dim MontoMinimoConCategoria As Double

                    SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoMinimoConCategoria = SalarioMinimoGeneral * 5

                    Ext(0) = .SueldoDiario() / 7 * 2 * Horas
                    If .SueldoDiario() <= SalarioMinimoGeneral Then
                        Ext(1) = Ext(0)
                        Ext(3) = Ext(0)
                    Else
                        If Ext(0) / 2 <= MontoMinimoConCategoria Then
                            Ext(1) = Ext(0) / 2
                            Ext(2) = Ext(0) / 2
                            Ext(3) = Ext(0) / 2
                        Else
                            Ext(1) = MontoMinimoConCategoria
                            Ext(2) = Ext(0) - MontoMinimoConCategoria
                            Ext(3) = MontoMinimoConCategoria
                        End If
                    End If
                    If (AcumEx + Ext(3)) > MontoMinimoConCategoria Then
                        Ext(1) = MontoMinimoConCategoria - AcumEx
                        If Ext(1) < 0 Then Ext(1) = 0
                        Ext(3) = MontoMinimoConCategoria
                    Else
                        Ext(3) = AcumEx + Ext(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_FIJAS_P_ = Ext

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function 'SUB_HORAS_EXTRAS_FIJAS_P_


    ''' <summary>
    ''' Rest-day work pays daily wage × 2 × days. The cap is 5 minimum wages times nExentos, which
    ''' the caller supplies as the raw record count. Example: minimum 200 and nExentos 3 give a cap
    ''' of 3000; daily 400 and 1 day give 800, split 400 exempt and 400 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double,
                                  ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double,
                                  ByVal AcumEx As Double) As Double()

        Dim Ext() As Double = {0, 0, 0, 0, 0}

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim VecesSalarioMinimoGeneral As Double
                    Dim MontoMinimoConCategoria As Double

                    VecesSalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoMinimoConCategoria = VecesSalarioMinimoGeneral * 5 * nExentos

                    Ext(0) = .SueldoDiario() * 2 * Dias
                    If .SueldoDiario() <= VecesSalarioMinimoGeneral Then
                        Ext(1) = Ext(0)
                        Ext(3) = Ext(0)
                    Else
                        If Ext(0) / 2 <= MontoMinimoConCategoria Then
                            Ext(1) = Ext(0) / 2
                            Ext(2) = Ext(0) / 2

                            Ext(3) = Ext(0) / 2
                        Else
                            Ext(1) = MontoMinimoConCategoria
                            Ext(2) = Ext(0) - MontoMinimoConCategoria
                            Ext(3) = MontoMinimoConCategoria
                        End If
                    End If
                    If (AcumEx + Ext(3)) > MontoMinimoConCategoria Then
                        Ext(1) = MontoMinimoConCategoria - AcumEx
                        If Ext(1) < 0 Then Ext(1) = 0
                        Ext(3) = MontoMinimoConCategoria
                    Else
                        Ext(3) = AcumEx + Ext(3)
                    End If
                End If

                SUB_DESCANSO_ = Ext

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday work uses the same pricing and running-cap logic as rest days, but nExentos is
    ''' replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double,
                                  ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double,
                                  ByVal AcumEx As Double) As Double()

        Dim Ext() As Double = {0, 0, 0, 0, 0}

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim VecesSalarioMinimoGeneral As Double
                    Dim MontoMinimoConCategoria As Double

                    VecesSalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole number: 1.5 gives 2 and 2 gives 2, so the cap
                    ' grows by 5 minimum wages per started day. Example: a minimum of 200 and 1.5
                    ' days give a cap of 2000.
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    MontoMinimoConCategoria = VecesSalarioMinimoGeneral * 5 * nExentos

                    Ext(0) = .SueldoDiario() * 2 * Dias
                    If .SueldoDiario() <= VecesSalarioMinimoGeneral Then
                        Ext(1) = Ext(0)
                        Ext(3) = Ext(0)
                    Else
                        If Ext(0) / 2 <= MontoMinimoConCategoria Then
                            Ext(1) = Ext(0) / 2
                            Ext(2) = Ext(0) / 2
                            Ext(3) = Ext(0) / 2
                        Else
                            Ext(1) = MontoMinimoConCategoria
                            Ext(2) = Ext(0) - MontoMinimoConCategoria
                            Ext(3) = MontoMinimoConCategoria
                        End If
                    End If
                    If (AcumEx + Ext(3)) > MontoMinimoConCategoria Then
                        Ext(1) = MontoMinimoConCategoria - AcumEx
                        If Ext(1) < 0 Then Ext(1) = 0
                        Ext(3) = MontoMinimoConCategoria
                    Else
                        Ext(3) = AcumEx + Ext(3)
                    End If
                End If

                SUB_FESTIVO_ = Ext

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Manually entered double hours, concept 10A: a captured amount overrides the total, which is
    ''' then added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)

        End Try

    End Function 'p_10A_HorasDobles

End Class 'CLS_IXNOMEX
