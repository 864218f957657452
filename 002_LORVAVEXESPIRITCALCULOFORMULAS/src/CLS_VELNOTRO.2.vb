' Computes payroll earnings for individual concept codes in the shared concept collection: each
' method fills a concept's Total, Exento (exempt) and Gravado (taxable), and several also add into
' the running concepts PGR1, PGR2 and EXEN. Most captured concepts take Cap1 as their amount,
' while p_04 and p_05 scale it by the worker's SueldoDiario. p_10_HORAS_EXTRAS_ groups overtime
' records by week and splits hours into doubles and triples. It then calls the private SUB_
' helpers, which return a gross, exempt, taxable and running-exempt figure for each kind of time,
' and applies a per-week exempt budget to them. Any exception is caught and shown in a message
' box, so concepts already written before the failure keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' Extra quarters pay at the hourly rate SueldoDiario / 8 times Cap1 hours, plus Cap2 as a flat
    ''' amount. For example, a daily wage of 400 with Cap1 = 3 and Cap2 = 20 gives 50 * 3 + 20 =
    ''' 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                ' Zeroing first means a concept that is not captured ends at 0 rather than at
                ' whatever Total it held before.
                .Item("04").Total = 0


                If .Item("04").Capturado Then

                    .Item("04").Total = TRABAJADOR.SueldoDiario / 8 * .Item("04").Cap1
                    .Item("04").Total += .Item("04").Cap2


                End If

                ' Nothing here is exempt, so Gravado always equals Total and the result is fully
                ' taxable.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days come from DPEND.Cap1, are copied into concept 05 and are paid at the daily
    ''' wage. For example, 2.5 days at 400 gives 05.Total = 1000. DPEND.Total is reset here but
    ''' 05.Total is not.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1 '28/11/2011 SE SUSTITUYE EL DIA PLENO POR EL DIA DE ACUERDO AL INFORME DE DIAS PENDIENTES
                        ' Concept 05 records the day count as its own Cap1, so later readers of 05
                        ' see both the days and the amount.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                End If

                ' Runs whether or not DPEND was captured, so PGR1 receives whatever 05.Total holds
                ' at this point.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is not captured, the Total already on concept 06 is kept rather than reset.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is exempt and none is taxable, and unlike 07, 08 and 10A it is
                ' not added to PGR1.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes Cap1 as Total when captured, adds Total to PGR1 and treats it as fully taxable.
    ''' Without a capture, the existing Total is still added to PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    End Function
    ''' <summary>
    ''' Same pattern as p_07_CompensacionRET for concept 08: Cap1 becomes Total when captured, Total
    ''' goes into PGR1 and all of it is taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    End Function
    ''' <summary>
    ''' A captured Cap1 overrides the computed top-up. Unlike concepts 07 and 08, the result
    ''' accumulates into PGR2, not PGR1.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08A").Total = 0
                TRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim SAL_MIN As Double = gPARAMS02.SalarioMinimoZona
                    ' Without a captured amount, the compensation tops 31 up to 16 minimum
                    ' wages. For example, minimum wage 60 gives 960, and a 31 total of 900
                    ' leaves 60. This needs 31 computed first, it stays zero when 31 is zero,
                    ' and it stays zero when 31 reaches the 16-wage amount.
                    Dim SMG As Double = SAL_MIN * 16
                    If .Item("31").Total <> 0 And SMG > .Item("31").Total Then
                        .Item("08A").Total = SMG - .Item("31").Total
                    End If
                End If
                ' Total is reset to 0 at the start, so only the amount computed in this call is
                ' added into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts the overtime records into doubles (10), triples (11), festive days (17), rest days
    ''' (18) and fixed hours (10C). Exempt parts are tracked in EX10, EX17 and EX18 and finally
    ''' summed into EXEN. Returns at once, leaving every concept untouched, when no overtime
    ''' collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Only these three totals are zeroed. Concepts 17, 18, 10C, EX17 and EX18, and
                ' every Cap1, are accumulated onto what they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0


                Dim AcumEx As Double = 0
                Dim TEM As CLS_TIEMPoEXTRA
                Dim TIEMPoEXTRAcag As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                Dim i As Integer = 0
                Dim SemanaActual As Integer = 0

                ' First pass: merges consecutive records of the same Semana into one TEM keyed by
                ' the week number as text. A week that reappears after a different week starts a
                ' new TEM, so the grouping depends on input order. A first record whose Semana is
                ' 0 takes the lookup branch against the still empty collection. i ends as the
                ' total record count.
                For Each TIEMPO_EXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    i += 1
                    If TIEMPO_EXTRA.Semana <> SemanaActual Then
                        TEM = New CLS_TIEMPoEXTRA
                        TEM.ClaveConcepto = TIEMPO_EXTRA.Semana.ToString
                    Else
                        TEM = TIEMPoEXTRAcag.Item(TIEMPO_EXTRA.Semana.ToString)
                    End If
                    With TEM
                        .DescansoActuales += TIEMPO_EXTRA.DescansoActuales
                        .DescansoAnteriores += TIEMPO_EXTRA.DescansoAnteriores
                        .DescansoTotal += TIEMPO_EXTRA.DescansoTotal

                        .FestivoActual += TIEMPO_EXTRA.FestivoActual
                        .FestivoAnteriores += TIEMPO_EXTRA.FestivoAnteriores
                        .FestivoTotal += TIEMPO_EXTRA.FestivoTotal

                        .HorasExtraActuales += TIEMPO_EXTRA.HorasExtraActuales
                        .HorasExtraAnteriores += TIEMPO_EXTRA.HorasExtraAnteriores
                        .HorasExtraTotales += TIEMPO_EXTRA.HorasExtraTotales

                        .HorasExtra_fijas += TIEMPO_EXTRA.HorasExtra_fijas
                        TEM.ClavePeriodo = TIEMPO_EXTRA.ClavePeriodo
                        TEM.Semana = TIEMPO_EXTRA.Semana
                        TIEMPoEXTRAcag.Add(TEM)
                    End With
                    SemanaActual = TIEMPO_EXTRA.Semana
                Next
                ' Second pass over the weekly groups. SemanaActual restarts at 0 so the first week
                ' resets AcumEx.
                SemanaActual = 0
                Dim Exentos As Integer
                Dim acuExAc As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)


                For Each TIEMPO_EXTRA As CLS_TIEMPoEXTRA In TIEMPoEXTRAcag
                    ' acuEx is the caller's exempt budget: the minimum-wage figure times 10 for
                    ' categories starting with "Q" and times 5 otherwise. It is rebuilt on every
                    ' iteration, so each week starts with a full budget.
                    Exentos = CInt(IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5))
                    Dim acuEx = acuExAc * Exentos
                    ' AcumEx is the helpers' running exempt amount. It is cleared only when the
                    ' week changes, and SemanaActual is updated only inside the IsSemanaTrunca
                    ' block.
                    If TIEMPO_EXTRA.Semana <> SemanaActual Then
                        AcumEx = 0
                    End If
                    ' IndexSemana is the record count from the first pass, not a position of the
                    ' current week, and it is passed as the helpers' nExentos argument.
                    Dim IndexSemana As Double = i
                    ' Hours up to ExentosS (18 for "Q" categories, 9 otherwise) count as doubles
                    ' and the rest as triples. For example, 12 hours in a non-Q period give 9
                    ' doubles and 3 triples, while a Q period keeps all 12 as doubles.
                    Dim ExentosS As Integer = CInt(IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 18, 9))
                    With TIEMPO_EXTRA
                        .HorasExtraDobles += IIf(TIEMPO_EXTRA.HorasExtraActuales >= ExentosS, ExentosS, TIEMPO_EXTRA.HorasExtraActuales)
                        .HorasExtraTriples += IIf(TIEMPO_EXTRA.HorasExtraActuales >= ExentosS, TIEMPO_EXTRA.HorasExtraActuales - ExentosS, 0)
                    End With
                    ' The test reads TEM, the group left over from the first pass, not the current
                    ' TIEMPO_EXTRA, so it gives the same answer for every week.
                    If Not TEM.IsSemanaTrunca Then
                        ' Helper results are arrays: slot 0 is gross, 1 exempt, 2 taxable, and 3
                        ' the running exempt figure after this amount.
                        Dim HD_() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TIEMPO_EXTRA.HorasExtraDobles, 0, IndexSemana, AcumEx)
                        .Item("10").Cap1 += TIEMPO_EXTRA.HorasExtraDobles
                        .Item("10").Total += HD_(0)
                        ' Slot 3 already starts from the AcumEx passed in, or is pinned at the
                        ' helper's cap, and is added onto AcumEx here.
                        AcumEx += HD_(3)
                        Dim ex = HD_(1)
                        ' When the helper's exempt part reaches the remaining budget, only the
                        ' budget is exempt and the budget drops to 0. In that branch slot 2 is not
                        ' added to PGR1. For example, minimum 100 in a non-Q period gives a budget
                        ' of 500: an exempt 300 leaves 200, and a later exempt 250 is cut to 200.
                        If ex >= acuEx Then
                            .Item("EX10").Total += acuEx
                            .Item("10").Exento += acuEx
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            acuEx = 0
                        Else
                            ' Below the budget, the full exempt part counts, the taxable part goes
                            ' to PGR1, and the budget shrinks but never goes below 0.
                            .Item("EX10").Total += HD_(1)
                            .Item("PGR1").Total += HD_(2)
                            .Item("10").Exento += HD_(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            acuEx -= HD_(1)
                            acuEx = IIf(acuEx <= 0, 0, acuEx)
                        End If

                        ' Triples have no exempt part, so their whole amount goes to PGR1 and
                        ' 11.Exento is set to 0 on each week.
                        Dim HT_() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TIEMPO_EXTRA.HorasExtraTriples)
                        .Item("11").Cap1 += TIEMPO_EXTRA.HorasExtraTriples
                        .Item("11").Total += HT_(0)
                        .Item("PGR1").Total += HT_(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' Festive days draw on the same acuEx budget left after doubles and carry
                        ' AcumEx forward. No taxable amount from festive days is added to PGR1.
                        Dim FRD_() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TIEMPO_EXTRA.FestivoActual, 0, IndexSemana, AcumEx)
                        .Item("17").Cap1 += TIEMPO_EXTRA.FestivoActual
                        .Item("17").Total += FRD_(0)
                        AcumEx += FRD_(3)
                        ex = FRD_(1)
                        If ex >= acuEx Then
                            If acuEx > 0 Then
                                .Item("EX17").Total += acuEx
                                .Item("17").Exento += acuEx
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                acuEx = 0
                            ' When the budget is already spent and concept 17 has a nonzero Total,
                            ' 0.01 is still recorded as exempt.
                            ElseIf .Item("17").Total <> 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                acuEx = 0
                            End If
                        Else
                            ' Below the budget, a nonzero exempt part is counted in full and the
                            ' budget is reduced, floored at 0.
                            If ex <> 0 Then
                                .Item("EX17").Total += ex
                                .Item("17").Exento += ex
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                acuEx -= ex
                                acuEx = IIf(acuEx <= 0, 0, acuEx)
                            ElseIf .Item("17").Total <> 0 And ex > 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                acuEx = 0
                            End If
                        End If

                        ' Rest days follow the same budget rules as doubles, including adding slot
                        ' 2 to PGR1 only when the exempt part stays under the remaining budget.
                        Dim _D = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TIEMPO_EXTRA.DescansoActuales, 0, IndexSemana, AcumEx)
                        .Item("18").Cap1 += TIEMPO_EXTRA.DescansoActuales
                        .Item("18").Total += _D(0)
                        AcumEx += _D(3)
                        ex = _D(1)
                        If ex >= acuEx Then
                            .Item("EX18").Total += acuEx
                            .Item("18").Exento += acuEx
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            acuEx = 0
                        Else
                            .Item("EX18").Total += _D(1)
                            .Item("PGR1").Total += _D(2)
                            .Item("18").Exento += _D(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            acuEx -= _D(1)
                            acuEx = IIf(acuEx <= 0, 0, acuEx)
                        End If

                        '22/11/2011 SE AGREGAN CONCEPTOS POR AUTORIZACION

                        Dim HF_() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TIEMPO_EXTRA.HorasExtra_fijas, 0, IndexSemana, AcumEx)
                        ' Fixed hours skip the acuEx budget: their exempt part is added to EX10
                        ' and 10C in full, and their taxable part always goes to PGR1.
                        .Item("10C").Cap1 += TIEMPO_EXTRA.HorasExtra_fijas
                        .Item("10C").Total += HF_(0)
                        .Item("EX10").Total += HF_(1)
                        .Item("PGR1").Total += HF_(2)
                        .Item("10C").Exento += HF_(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                        AcumEx += HF_(3)
                        SemanaActual = TIEMPO_EXTRA.Semana
                    End If
                Next
                ' EX17 and EX18 are not zeroed in this method, so any value they held before is
                ' also carried into EXEN.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total


            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple hours are paid at three times the hourly rate SueldoDiario / 8 and are fully taxable.
    ''' For example, wage 400 and 3 hours give 50 * 3 * 3 = 450 in slots 0 and 2, with slot 1 left
    ''' at 0. Zero or negative hours return all zeros. After an exception the function ends without
    ''' a Return, so it yields Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim C_() As Double = New Double(3) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    C_(0) = .SueldoDiario / 8 * 3 * Horas
                    C_(2) = C_(0)
                    C_(2) = C_(0)
                End If
            End With

            Return C_
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double hours pay 2 * SueldoDiario / 8 per hour. A worker at or below the minimum gets it all
    ''' exempt. Otherwise half is exempt, capped at EXENTO, which is the minimum times 10 for "Q"
    ''' categories or times 5 otherwise.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim C_() As Double = New Double(4) {}

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If Horas > 0 Then
                'Obtenemos el salario mínimo de acuerdo a la categoría y la zona
                Dim SAL_MIN As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                Dim Exentos As Double = CDbl(IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5))

                Dim EXENTO As Double = SAL_MIN * Exentos

                ' Worked example: wage 400, minimum 100, non-Q period (EXENTO 500), 9 hours give a
                ' gross of 900. Half is 450, which is within 500, so 450 is exempt and 450
                ' taxable.
                C_(0) = TRABAJADOR.SueldoDiario / 8 * 2 * Horas
                ' In this branch slot 2 stays 0, so the whole gross is exempt unless the AcumEx
                ' check below reduces it.
                If TRABAJADOR.SueldoDiario <= SAL_MIN Then
                    C_(1) = C_(0)
                    C_(3) = C_(0)
                Else
                    ' The half-split keeps exempt plus taxable equal to gross. Above the cap,
                    ' exempt is EXENTO and taxable takes the rest.
                    If C_(0) / 2 <= EXENTO Then
                        C_(1) = C_(0) / 2
                        C_(2) = C_(0) / 2
                        C_(3) = C_(0) / 2
                    Else
                        C_(1) = EXENTO
                        C_(2) = C_(0) - EXENTO
                        C_(3) = EXENTO
                    End If
                End If


                ' When the running exempt would pass EXENTO, only what is left of EXENTO is
                ' exempt, never below zero, and the running total is pinned at EXENTO. Slot
                ' (2) takes the rest of the gross amount.
                If (AcumEx + C_(3)) > EXENTO Then
                    C_(1) = EXENTO - AcumEx
                    If C_(1) < 0 Then
                        C_(1) = 0
                    End If
                    C_(2) = C_(0) - C_(1)
                    C_(3) = EXENTO
                Else
                    C_(3) = AcumEx + C_(3)
                End If
            End If

            Return C_
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same exempt rules as the doubles helper, but the rate is SueldoDiario / 7 * 2 per hour and
    ''' EXENTO is always the minimum times 5, whatever the category. For example, wage 350 and 4
    ''' hours give a gross of 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim C_() As Double = New Double(4) {}

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If Horas > 0 Then
                'Obtenemos el salario mínimo de acuerdo a la categoría y la zona
                Dim SAL_MIN As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                Dim EXENTO As Double

                EXENTO = SAL_MIN * 5

                C_(0) = TRABAJADOR.SueldoDiario / 7 * 2 * Horas
                If TRABAJADOR.SueldoDiario <= SAL_MIN Then
                    C_(1) = C_(0)
                    C_(3) = C_(0)
                Else
                    If C_(0) / 2 <= EXENTO Then
                        C_(1) = C_(0) / 2
                        C_(2) = C_(0) / 2
                        C_(3) = C_(0) / 2
                    Else
                        C_(1) = EXENTO
                        C_(2) = C_(0) - EXENTO
                        C_(3) = EXENTO
                    End If
                End If


                If (AcumEx + C_(3)) > EXENTO Then
                    C_(1) = EXENTO - AcumEx
                    If C_(1) < 0 Then
                        C_(1) = 0
                    End If
                    C_(2) = C_(0) - C_(1)
                    C_(3) = EXENTO
                Else
                    C_(3) = AcumEx + C_(3)
                End If
            End If

            Return C_
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest days pay twice the daily wage per day. The exempt cap is the minimum times 5 times
    ''' nExentos, and p_10_HORAS_EXTRAS_ passes its overtime record count as nExentos. For example,
    ''' minimum 100 with 2 records gives a cap of 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim C_() As Double = New Double(4) {}

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If Dias > 0 Then
                'Obtenemos el salario mínimo de acuerdo a la categoría y la zona
                Dim SAL_MIN As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                Dim EXENTO As Double = SAL_MIN * 5 * nExentos

                C_(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= SAL_MIN Then
                    C_(1) = C_(0)
                    C_(3) = C_(0)
                Else
                    If C_(0) / 2 <= EXENTO Then
                        C_(1) = C_(0) / 2
                        C_(2) = C_(0) / 2
                        C_(3) = C_(0) / 2
                    Else
                        C_(1) = EXENTO
                        C_(2) = C_(0) - EXENTO
                        C_(3) = EXENTO
                    End If
                End If


                ' With AcumEx 200 and this call's exempt 900 against a cap of 1000, the exempt
                ' part is cut to 800 and the rest of the gross becomes taxable.
                If (AcumEx + C_(3)) > EXENTO Then
                    C_(1) = EXENTO - AcumEx
                    If C_(1) < 0 Then
                        C_(1) = 0
                    End If
                    C_(2) = C_(0) - C_(1)
                    C_(3) = EXENTO
                Else
                    C_(3) = AcumEx + C_(3)
                End If
            End If


            Return C_
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Festive days pay twice the daily wage per day. The incoming nExentos is replaced by the day
    ''' count rounded up, and the exempt cap is the minimum times 5 per counted day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim C_() As Double = New Double(4) {}

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If Dias > 0 Then
                'Obtenemos el salario mínimo de acuerdo a la categoría y la zona
                Dim SAL_MIN As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                ' Rounds a fractional day count up: 1.5 becomes 2, and 2 stays 2. Decimal.Truncate
                ' drops the fraction before the one-day step.
                nExentos = CDbl(IIf(Dias - Decimal.Truncate(New Decimal(Dias)) > 0, Decimal.Truncate(New Decimal(Dias)) + Decimal.One, Decimal.Truncate(New Decimal(Dias))))
                Dim EXENTO As Double = SAL_MIN * 5 * nExentos

                ' Example: wage 400, minimum 100, 1.5 days give a gross of 1200 and a cap of 1000.
                ' Half, 600, is within the cap, so 600 is exempt and 600 taxable before the AcumEx
                ' check.
                C_(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= SAL_MIN Then
                    C_(1) = C_(0)
                    C_(3) = C_(0)
                Else
                    If C_(0) / 2 <= EXENTO Then
                        C_(1) = C_(0) / 2
                        C_(2) = C_(0) / 2
                        C_(3) = C_(0) / 2
                    Else
                        C_(1) = EXENTO
                        C_(2) = C_(0) - EXENTO
                        C_(3) = EXENTO
                    End If
                End If


                If (AcumEx + C_(3)) > EXENTO Then
                    C_(1) = EXENTO - AcumEx
                    If C_(1) < 0 Then
                        C_(1) = 0
                    End If
                    C_(2) = C_(0) - C_(1)
                    C_(3) = EXENTO
                Else
                    C_(3) = AcumEx + C_(3)
                End If
            End If


            Return C_
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured double hours (10A) take Cap1 as Total, add it to PGR1 and are fully taxable.
    ''' Without a capture, the existing Total is still added.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    End Function
#End Region
End Class
