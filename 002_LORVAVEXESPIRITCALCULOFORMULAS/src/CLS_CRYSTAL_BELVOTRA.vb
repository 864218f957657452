' Computes individual payroll concepts for one worker and one period, writing each concept's
' Total, Exento and Gravado into the mCONCEPTOS collection by code and adding taxable amounts into
' running sums such as "PGR1", "PGR2" and "EXEN". Most p_ routines either copy a captured value
' (Cap1) or derive an amount, then split it into exempt and taxed parts. p_10_HORAS_EXTRAS_ first
' groups time records by week, then hands each week's hours and days to private helpers. Each
' helper returns an array of total, exempt, charge and running exempt amounts, and the caller
' spends a per-week exemption budget from those arrays. Every routine catches its own exceptions,
' shows them in a MessageBox and returns, so a failure can leave concepts partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_BELVOTRA

    Implements I_FORMULARIO

    ''' <summary>
    ''' Pending days are paid at the daily wage into concept 05, with DPEND holding the day count.
    ''' Captured days win when Cap1 is nonzero. Otherwise the days are derived from a hire or rehire
    ''' ("A"/"R") that fell inside the previous period with nothing paid then. Example: last
    ''' movement on the 10th, current period starting on the 16th, daily wage 200 gives 6 days and a
    ''' 05 total of 1200. Concept 05 is fully taxable.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS

            Try
                ' Only DPEND is zeroed here. If neither branch below assigns 05, its existing
                ' Total is what gets added to PGR1 and split.
                .Item("DPEND").Total = 0

                'DIAS PENDIENTES CAPTURADO
                If .Item("DPEND").Capturado Then
                    ' A captured value of zero falls through without touching 05, so the
                    ' derived-days branch is not tried either.
                    If .Item("DPEND").Cap1 <> 0 Then

                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                Else

                    'DIAS PENDIENTES POR ULTIMO MOVIMIENTO
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' Both bounds are inclusive, so a movement on the first or last day of the
                        ' previous period qualifies.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' DayOfYear differences count calendar days, the same as
                            ' DateInterval.Day. A movement dated after the current period's start
                            ' gives a negative count, which the next line clamps to 0.
                            .Item("DPEND").Total = CLng(DateAndTime.DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial))
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                End If

                ' Runs on every path, including when no days were found, so 05 always contributes
                ' to PGR1.
                .Item("PGR1").Total += .Item("05").Total

                ' Exento is fixed at 0, which makes Gravado equal to the full 05 total.
                .Item("05").Exento = 0 'nExentos
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            Catch ex As Exception
                MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' The reimbursement is used as captured, or as whatever Total already holds when not captured.
    ''' It is marked fully exempt and, unlike the neighbouring concepts, is not added to PGR1.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS

            Try

                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total 'nExentos
                .Item("06").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the Total. Otherwise the existing Total stands. The amount is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS

            Try

                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            Catch ex As Exception
                MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' This follows the same pattern as p_07_CompensacionRET: the captured value or the existing
    ''' Total is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS

            Try
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            Catch ex As Exception
                MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
            End Try

        End With
    End Function


    ''' <summary>
    ''' Tops concept 31 up to a ceiling derived from the zone minimum wage. The result goes into
    ''' PGR2 rather than PGR1 and is fully taxable. Because the derived amount depends on concept
    ''' 31's Total, this must run after whatever computes 31.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim nSal_Minimo, ua, nSueldoMaximo As Double

        With mTRABAJADOR
            With mCONCEPTOS

                Try
                    ' 08A is zeroed first, so when 31 is zero the derived branch leaves it at 0
                    ' instead of keeping a stale value.
                    .Item("08A").Total = 0

                    ' This is called on the worker before the capture check, whichever branch
                    ' follows.
                    mTRABAJADOR.LoadKardexBasico()

                    If .Item("08A").Capturado Then
                        .Item("08A").Total = .Item("08A").Cap1
                    Else
                        nSal_Minimo = gPARAMS02.SalarioMinimoZona
                        ' The ceiling is 16 minimum wages, and 08A makes up the difference to
                        ' it from concept 31, which must already be computed. Minimum 100
                        ' gives 1600, and a 31 of 1200 gives 400. A 31 above 1600 leaves 08A
                        ' at 0; a zero 31 leaves 08A at 0.
                        nSueldoMaximo = nSal_Minimo * 16

                        If .Item("31").Total <> 0 Then .Item("08A").Total = nSueldoMaximo - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0

                    End If

                    ' It is added with +=, so PGR2 keeps whatever earlier routines put there.
                    .Item("PGR2").Total += .Item("08A").Total

                    .Item("08A").Exento = 0
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

                Catch ex As Exception
                    MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
                End Try

            End With

        End With

    End Function

    ''' <summary>
    ''' Pays overtime, holiday, rest-day and fixed overtime per week. It accumulates totals into
    ''' concepts 10, 11, 17, 18 and 10C, exempt amounts into EX10, EX17 and EX18, and charges into
    ''' PGR1, then adds the three EX totals into EXEN. Unlike the other p_ routines it takes the
    ''' time records as its fourth argument. A Nothing collection returns at once, leaving every
    ''' concept as it was.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        With mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS

                    Try

                        ' Only these three totals are zeroed. Cap1, Exento and Gravado of these
                        ' concepts, and all fields of 17, 18, 10C, EX17 and EX18, are added to
                        ' below, so their starting values carry into the result.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim nMonto10Anterior As Double = 0
                        Dim xConcepTiempoExtra As CLS_TIEMPoEXTRA, xConcepTiempoExtraColecc As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim xIndice As Integer = 0
                        Dim nSemana As Integer

                        ' Grouping depends on the records arriving ordered by week. Only a change
                        ' from the previous record's Semana starts a new aggregate keyed by the
                        ' week number as a string. Records of the same week that follow one
                        ' another are summed into the aggregate already in the collection.
                        For Each ConceptoHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ' After the loop this holds the number of input records, not the
                            ' number of weeks. It is passed on as nExentos.
                            xIndice += 1

                            'ACUMULAR HORAS DE MATUTINO,VESPERTINO,NOCTURNO EN UNA SOLA POR SEMANA

                            If ConceptoHrs.Semana <> nSemana Then
                                xConcepTiempoExtra = New CLS_TIEMPoEXTRA
                                xConcepTiempoExtra.ClaveConcepto = (ConceptoHrs.Semana).ToString
                            Else
                                xConcepTiempoExtra = xConcepTiempoExtraColecc.Item(ConceptoHrs.Semana.ToString)
                            End If


                            With xConcepTiempoExtra
                                .DescansoActuales += ConceptoHrs.DescansoActuales
                                .DescansoAnteriores += ConceptoHrs.DescansoAnteriores
                                .DescansoTotal += ConceptoHrs.DescansoTotal

                                .FestivoActual += ConceptoHrs.FestivoActual
                                .FestivoAnteriores += ConceptoHrs.FestivoAnteriores
                                .FestivoTotal += ConceptoHrs.FestivoTotal

                                .HorasExtraActuales += ConceptoHrs.HorasExtraActuales
                                .HorasExtraAnteriores += ConceptoHrs.HorasExtraAnteriores
                                .HorasExtraTotales += ConceptoHrs.HorasExtraTotales

                                .HorasExtra_fijas += ConceptoHrs.HorasExtra_fijas

                            End With

                            xConcepTiempoExtra.ClavePeriodo = ConceptoHrs.ClavePeriodo
                            xConcepTiempoExtra.Semana = ConceptoHrs.Semana
                            xConcepTiempoExtraColecc.Add(xConcepTiempoExtra)

                            ' This remembers the week just processed so the next record can tell
                            ' whether its week changed.
                            nSemana = ConceptoHrs.Semana

                        Next


                        Dim nSem As Integer = 0
                        Dim nSalMinimo, nExentos_TriplesSueldo, nExentos As Double
                        Dim nExentos_DobleSueldo, nExentosFESTIVO2 As Integer
                        nSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        '-----------------------------------------------------------------------------------------------------------------
                        nSem = 0

                        For Each ConceptoHrs As CLS_TIEMPoEXTRA In xConcepTiempoExtraColecc

                            ' This sets the exemption factor by period category: 10 when the
                            ' category starts with "Q", otherwise 5.
                            nExentos_DobleSueldo = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' This is the per-week exemption budget, shared in order by double
                            ' hours, holiday and rest day. It is reset on every weekly aggregate.
                            ' Example: minimum wage 100 in a weekly period gives 500.
                            nExentos_TriplesSueldo = nSalMinimo * nExentos_DobleSueldo

                            ' The running exempt amount passed to the helpers as AcumEx restarts
                            ' whenever the week differs from the last week that was processed.
                            If ConceptoHrs.Semana <> nSem Then nMonto10Anterior = 0

                            nExentos = xIndice

                            'RESULTADO FINAL
                            Dim xSUB_HORAS As Double(), n10 As Double, nExento10 As Double, nSueldo10 As Double
                            Dim x17 As Double(), n17 As Double, nTEMP1 As Double
                            Dim x18 As Double(), n18 As Double, nTEMP2 As Double
                            Dim xSub10C As Double(), nHoras10C As Double, nExento10C As Double

                            ' This is the weekly hour threshold for doubles: 9 hours, or 18 for
                            ' "Q" categories.
                            nExentosFESTIVO2 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Hours up to the threshold are paid double and the excess is paid
                            ' triple. Example: 12 hours in a weekly period gives 9 double and 3
                            ' triple. The values are added to whatever the aggregate already
                            ' holds.
                            ConceptoHrs.HorasExtraDobles += IIf(ConceptoHrs.HorasExtraActuales >= nExentosFESTIVO2, nExentosFESTIVO2, ConceptoHrs.HorasExtraActuales)
                            ConceptoHrs.HorasExtraTriples += IIf(ConceptoHrs.HorasExtraActuales >= nExentosFESTIVO2, ConceptoHrs.HorasExtraActuales - nExentosFESTIVO2, 0)


                            ' The flag is read from xConcepTiempoExtra, the aggregate last
                            ' assigned by the grouping loop. When it is set, the week gets no
                            ' amounts and nSem is not advanced.
                            If Not xConcepTiempoExtra.IsSemanaTrunca Then

                                '============================================================================================================================================================================
                                '------------------------------------------------------------------------------------------------
                                'HORAS EXTRAS DobleSueldo
                                '------------------------------------------------------------------------------------------------

                                xSUB_HORAS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ConceptoHrs.HorasExtraDobles, 0, nExentos, nMonto10Anterior)
                                ' Hours are accumulated into Cap1 across weeks. The helper's total
                                ' goes into the concept total, and its element 3 goes into the
                                ' running exempt amount.
                                .Item("10").Cap1 += ConceptoHrs.HorasExtraDobles
                                .Item("10").Total += xSUB_HORAS(0) 'Monto Total
                                nMonto10Anterior += xSUB_HORAS(3) 'Monto Anterior

                                nTEMP1 = xSUB_HORAS(1)      'Monto Exento
                                ' If the helper's exempt amount reaches the remaining budget, only
                                ' the remainder is granted and the budget is exhausted for later
                                ' concepts this week. In that branch PGR1 does not receive the
                                ' helper's charge. Example: budget 500 and exempt 300 take the
                                ' else path, leaving 200.
                                If nTEMP1 >= nExentos_TriplesSueldo Then        'VALIDAR EL TOPE
                                    .Item("EX10").Total += nExentos_TriplesSueldo
                                    .Item("10").Exento += nExentos_TriplesSueldo
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    nExentos_TriplesSueldo = 0
                                Else
                                    .Item("EX10").Total += xSUB_HORAS(1)
                                    .Item("PGR1").Total += xSUB_HORAS(2) 'Monto Cargo
                                    .Item("10").Exento += xSUB_HORAS(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    nExentos_TriplesSueldo = nExentos_TriplesSueldo - xSUB_HORAS(1) 'DESCONTAR AL RESTO
                                    ' The remaining budget is clamped at zero, so later concepts
                                    ' never see a negative allowance.
                                    nExentos_TriplesSueldo = IIf(nExentos_TriplesSueldo <= 0, 0, nExentos_TriplesSueldo)
                                End If
                                '------------------------------------------------------------------------------------------------
                                'HORAS EXTRAS TripleSueldo
                                '------------------------------------------------------------------------------------------------
                                xSUB_HORAS = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ConceptoHrs.HorasExtraTriples)
                                ' Triple hours are paid with no exemption. Their charge (element
                                ' 2, equal to the total) always goes to PGR1, and Exento is
                                ' reassigned to 0 each week rather than accumulated.
                                .Item("11").Cap1 += ConceptoHrs.HorasExtraTriples
                                .Item("11").Total += xSUB_HORAS(0) 'Monto Total
                                .Item("PGR1").Total += xSUB_HORAS(2) 'Monto Cargo

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '------------------------------------------------------------------------------------------------
                                'FESTIVO
                                '------------------------------------------------------------------------------------------------

                                x17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, ConceptoHrs.FestivoActual, 0, nExentos, nMonto10Anterior)
                                ' The holiday helper sizes its own cap from the day count. The
                                ' caller then limits the exempt part to what is left of the week's
                                ' budget. Holiday charges are never added to PGR1 here.
                                .Item("17").Cap1 += ConceptoHrs.FestivoActual
                                .Item("17").Total += x17(0) 'Monto Total
                                nMonto10Anterior += x17(3) 'Monto Anterior
                                nTEMP1 = x17(1)      'Monto Exento
                                ' With budget left, the remainder is granted. Example: budget 200
                                ' and holiday exempt 250 grant 200. With no budget left but a
                                ' nonzero holiday total, a fixed 0.01 is still marked exempt.
                                If nTEMP1 >= nExentos_TriplesSueldo Then
                                    If nExentos_TriplesSueldo > 0 Then 'SOLO SI SOBRAN EXENTOS
                                        .Item("EX17").Total += nExentos_TriplesSueldo
                                        .Item("17").Exento += nExentos_TriplesSueldo
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos_TriplesSueldo = 0
                                    Else
                                        If .Item("17").Total <> 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            nExentos_TriplesSueldo = 0
                                        End If
                                    End If

                                Else
                                    ' The exempt amount fits within the budget, so it is granted
                                    ' in full and subtracted from the budget.
                                    If nTEMP1 <> 0 Then
                                        .Item("EX17").Total += nTEMP1
                                        .Item("17").Exento += nTEMP1
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos_TriplesSueldo = nExentos_TriplesSueldo - nTEMP1 'DESCONTAR AL RESTO
                                        nExentos_TriplesSueldo = IIf(nExentos_TriplesSueldo <= 0, 0, nExentos_TriplesSueldo)
                                    Else
                                        If .Item("17").Total <> 0 And nTEMP1 > 0 Then 'CALCULAR SEGUNDO DOBLE-TRIPLE-DOBLE
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            nExentos_TriplesSueldo = 0
                                        End If
                                    End If
                                End If

                                '------------------------------------------------------------------------------------------------
                                'DESCANSO
                                '------------------------------------------------------------------------------------------------
                                x18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, ConceptoHrs.DescansoActuales, 0, nExentos, nMonto10Anterior)
                                ' Rest days follow the same pattern as double hours: a capped
                                ' grant when the exempt amount reaches the remaining budget,
                                ' otherwise a full grant plus a PGR1 charge, with the budget
                                ' reduced.
                                .Item("18").Cap1 += ConceptoHrs.DescansoActuales
                                .Item("18").Total += x18(0) 'Monto Total
                                nMonto10Anterior += x18(3) 'Monto Anterior

                                nTEMP2 = x18(1)      'Monto Exento

                                If nTEMP2 >= nExentos_TriplesSueldo Then
                                    .Item("EX18").Total += nExentos_TriplesSueldo
                                    .Item("18").Exento += nExentos_TriplesSueldo
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    nExentos_TriplesSueldo = 0
                                Else
                                    .Item("EX18").Total += x18(1)
                                    .Item("PGR1").Total += x18(2) 'Monto Cargo
                                    .Item("18").Exento += x18(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    nExentos_TriplesSueldo = nExentos_TriplesSueldo - x18(1) 'DESCONTAR AL RESTO
                                    nExentos_TriplesSueldo = IIf(nExentos_TriplesSueldo <= 0, 0, nExentos_TriplesSueldo)
                                End If

                                '------------------------------------------------------------------------------------------------
                                'HORAS EXTRAS FIJOS 10C HORAS EXTRAS FIJAS PAGADAS AL DOBLE
                                '------------------------------------------------------------------------------------------------
                                xSub10C = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, ConceptoHrs.HorasExtra_fijas, 0, nExentos, nMonto10Anterior)
                                ' Fixed overtime is not checked against the weekly budget and does
                                ' not reduce it. Its exempt amount is added straight to EX10 and
                                ' to 10C's Exento.
                                .Item("10C").Cap1 += ConceptoHrs.HorasExtra_fijas
                                .Item("10C").Total += xSub10C(0)
                                .Item("EX10").Total += xSub10C(1)
                                .Item("PGR1").Total += xSub10C(2) 'Monto Cargo
                                .Item("10C").Exento += xSub10C(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                nMonto10Anterior += xSub10C(3)
                                '============================================================================================================================================================

                                nSem = ConceptoHrs.Semana
                            End If

                        Next

                        ' These run once after all weeks, adding the accumulated EX totals to
                        ' EXEN, which other routines also add into.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total 'F 16 Total + Exenta 16  + Gravada 16
                        .Item("EXEN").Total += .Item("EX18").Total 'D 17 Total + Exenta 17  + Gravada 17

                    Catch ex As Exception
                        MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
                    End Try

                End With

            End With

        End With

    End Function

    ''' <summary>
    ''' The triple-hour amount is the daily wage divided into 8 hours, times 3, times the hours.
    ''' Example: daily wage 400 and 3 hours gives 50 × 3 × 3 = 450. Element 2 repeats the total as
    ''' the charge, and elements 1 and 3 stay 0, so nothing is exempt. Zero or negative hours return
    ''' all zeros. On an exception the function returns Nothing, and the caller's indexing then
    ''' raises inside p_10_HORAS_EXTRAS_'s handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal Horas As Double) As Double()

        Dim xSubMonto(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then

                    xSubMonto(0) = (.SueldoDiario / 8) * 3 * Horas   'Facto sin decimales
                    xSubMonto(2) = xSubMonto(0)

                    xSubMonto(2) = xSubMonto(0)


                End If

                Return xSubMonto
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns a five-element array: [0] total, [1] exempt, [2] charge, and [3] the running exempt
    ''' amount including AcumEx. Element 4 is never set. The total is the daily wage divided into 8
    ''' hours, times 2, times the hours. A worker at or below the minimum wage has the whole total
    ''' exempt with no charge. Otherwise half is exempt up to the cap of minimum wage times the
    ''' category factor. Zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Horas As Double, _
                                    ByVal MontoAnterior As Double, _
                                    ByVal nExentos As Integer, _
                                    ByVal AcumEx As Double) As Double()

        '0 Monto Total
        '1 Monto Exento
        '2 Retencion

        Dim xSalMinimo, xMontoExe, xSubMonto(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then

                        'Exento
                        xSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                        'Factor de exentos
                        Dim Factor As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        ' This is the cap on exempt pay. Example: minimum wage 100 and a weekly
                        ' category gives 500.
                        xMontoExe = xSalMinimo * Factor


                        'Monto total a pagar por horas extras. SueldoDiario/8*2* horas
                        xSubMonto(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas   'Facto sin decimales

                        ' The total is fully exempt at or below the minimum wage, so element 2
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= xSalMinimo Then
                            xSubMonto(1) = xSubMonto(0)
                            xSubMonto(3) = xSubMonto(0)
                        Else
                            ' Example: daily wage 200 and 6 hours gives a total of 300, of which
                            ' half, 150, is under the 500 cap. That makes 150 exempt and 150
                            ' charged.
                            If xSubMonto(0) / 2 <= xMontoExe Then
                                xSubMonto(1) = xSubMonto(0) / 2
                                xSubMonto(2) = (xSubMonto(0) / 2)
                                xSubMonto(3) = xSubMonto(0) / 2
                            Else
                                xSubMonto(1) = xMontoExe
                                xSubMonto(2) = xSubMonto(0) - xMontoExe
                                xSubMonto(3) = xMontoExe
                            End If
                        End If

                        ' The cap applies to the running sum. Example: AcumEx 400 plus 150 exceeds
                        ' 500, so the exempt part becomes 100 and element 3 is set to the cap.
                        ' Element 2 is left as computed above, so exempt plus charge can fall
                        ' short of the total here.
                        If AcumEx + xSubMonto(3) > xMontoExe Then 'VALIDAR EL TOPE
                            xSubMonto(1) = xMontoExe - AcumEx '5 - 1
                            xSubMonto(1) = IIf(xSubMonto(1) < 0, 0, xSubMonto(1))
                            xSubMonto(3) = xMontoExe
                        Else
                            xSubMonto(3) = AcumEx + xSubMonto(3)
                        End If

                    End If

                End With

            End With

            Return xSubMonto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' This matches SUB_HORAS_EXTRAS_DOBLES_P_ except in two ways. The hourly rate divides the
    ''' daily wage by 7 rather than 8, and the cap is always 5 minimum wages regardless of category.
    ''' Example: daily wage 210 and 4 hours gives 30 × 2 × 4 = 240. The returned array has the same
    ''' layout: total, exempt, charge and running exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal Horas As Double, _
                                      ByVal MontoAnterior As Double, _
                                      ByVal nExentos As Integer, _
                                      ByVal AcumEx As Double) As Double()

        '0 Monto Total
        '1 Monto Exento
        '2 Retencion

        Dim xSalMinimo, xMontoExe, xSubMonto(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then

                        'Exento
                        xSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        'Factor de exentos
                        xMontoExe = xSalMinimo * 5 '5 dias

                        'Monto total a pagar por horas extras. SueldoDiario/7*2* horas
                        xSubMonto(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas   'Facto sin decimales

                        ' The same three-way split applies: fully exempt at or below the minimum
                        ' wage, half exempt under the cap, or the cap exempt with the rest
                        ' charged.
                        If mTRABAJADOR.SueldoDiario <= xSalMinimo Then
                            xSubMonto(1) = xSubMonto(0)
                            xSubMonto(3) = xSubMonto(0)
                        Else
                            If xSubMonto(0) / 2 <= xMontoExe Then
                                xSubMonto(1) = xSubMonto(0) / 2
                                xSubMonto(2) = (xSubMonto(0) / 2)
                                xSubMonto(3) = xSubMonto(0) / 2
                            Else
                                xSubMonto(1) = xMontoExe
                                xSubMonto(2) = xSubMonto(0) - xMontoExe
                                xSubMonto(3) = xMontoExe
                            End If
                        End If

                        ' The running exempt amount is capped the same way. Element 3 returns
                        ' AcumEx plus this call's exempt, or the cap when that sum exceeds it.
                        If AcumEx + xSubMonto(3) > xMontoExe Then 'VALIDAR EL TOPE
                            xSubMonto(1) = xMontoExe - AcumEx '5 - 1
                            xSubMonto(1) = IIf(xSubMonto(1) < 0, 0, xSubMonto(1))
                            xSubMonto(3) = xMontoExe
                        Else
                            xSubMonto(3) = AcumEx + xSubMonto(3)
                        End If

                    End If

                End With

            End With

            Return xSubMonto

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Rest days are paid at twice the daily wage per day. The exempt cap scales with nExentos,
    ''' which the caller passes as the count of time records. Example: minimum wage 100 and nExentos
    ''' 3 give a cap of 1500. The array layout and the split rules are the same as in the hourly
    ''' helpers.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double) As Double()

        '0 Monto Total
        '1 Monto Exento
        '2 Retencion

        Dim xSalMinimo, xMontoExe, xSubMonto(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then

                        'Exento
                        xSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        'Factor de exentos
                        xMontoExe = xSalMinimo * 5 * nExentos
                        xSubMonto(0) = mTRABAJADOR.SueldoDiario * 2 * Dias   'Facto sin decimales

                        ' At or below the minimum wage the whole amount is exempt. Otherwise half
                        ' is exempt up to the cap.
                        If mTRABAJADOR.SueldoDiario <= xSalMinimo Then
                            xSubMonto(1) = xSubMonto(0)
                            xSubMonto(3) = xSubMonto(0)
                        Else
                            If xSubMonto(0) / 2 <= xMontoExe Then
                                xSubMonto(1) = xSubMonto(0) / 2
                                xSubMonto(2) = (xSubMonto(0) / 2)
                                xSubMonto(3) = xSubMonto(0) / 2
                            Else
                                xSubMonto(1) = xMontoExe
                                xSubMonto(2) = xSubMonto(0) - xMontoExe
                                xSubMonto(3) = xMontoExe
                            End If
                        End If

                        ' The running exempt sum is held at the cap, and this call's exempt share
                        ' is reduced to whatever room remains, never below zero.
                        If AcumEx + xSubMonto(3) > xMontoExe Then 'VALIDAR EL TOPE
                            xSubMonto(1) = xMontoExe - AcumEx '5 - 1
                            xSubMonto(1) = IIf(xSubMonto(1) < 0, 0, xSubMonto(1))
                            xSubMonto(3) = xMontoExe
                        Else
                            xSubMonto(3) = AcumEx + xSubMonto(3)
                        End If

                    End If

                End With

            End With

            Return xSubMonto

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday days are paid at twice the daily wage. The incoming nExentos is ignored and replaced
    ''' by the day count rounded up, so the cap is 5 minimum wages per started day. The array layout
    ''' and the split rules match the other helpers.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal Dias As Double, _
                           ByVal MontoAnterior As Double, _
                           ByVal nExentos As Double, _
                           ByVal AcumEx As Double) As Double()

        '0 Monto Total
        '1 Monto Exento
        '2 Retencion

        Dim xSalMinimo, xMontoExe, xSubMonto(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then

                        'Exento
                        xSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: 1.5 days gives a fractional part of 0.5, so the count becomes 2
                        ' and the cap is minimum wage × 10. Whole days such as 2 stay 2. CDec
                        ' keeps the subtraction exact.
                        nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))  'REDONDEAR DIAS HACIA ARRIBA
                        xMontoExe = xSalMinimo * 5 * nExentos
                        xSubMonto(0) = mTRABAJADOR.SueldoDiario * 2 * Dias   'Facto sin decimales

                        If mTRABAJADOR.SueldoDiario <= xSalMinimo Then
                            xSubMonto(1) = xSubMonto(0)
                            xSubMonto(3) = xSubMonto(0)
                        Else
                            If xSubMonto(0) / 2 <= xMontoExe Then
                                xSubMonto(1) = xSubMonto(0) / 2
                                xSubMonto(2) = (xSubMonto(0) / 2)
                                xSubMonto(3) = xSubMonto(0) / 2
                            Else
                                xSubMonto(1) = xMontoExe
                                xSubMonto(2) = xSubMonto(0) - xMontoExe
                                xSubMonto(3) = xMontoExe
                            End If
                        End If

                        ' As in the other helpers, the running exempt amount is capped, and the
                        ' exempt share shrinks to the remaining room, not below zero.
                        If AcumEx + xSubMonto(3) > xMontoExe Then 'VALIDAR EL TOPE
                            xSubMonto(1) = xMontoExe - AcumEx '5 - 1
                            xSubMonto(1) = IIf(xSubMonto(1) < 0, 0, xSubMonto(1))
                            xSubMonto(3) = xMontoExe
                        Else
                            xSubMonto(3) = AcumEx + xSubMonto(3)
                        End If

                    End If

                End With

            End With

            Return xSubMonto

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured double hours replace the Total when Capturado is set. Otherwise the existing Total
    ''' is used. The amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'CONCEPTO CAPTURADO
        With mCONCEPTOS
            Try

                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1

                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0 'nExentos
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            Catch ex As Exception
                MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            End Try

        End With
    End Function


End Class
