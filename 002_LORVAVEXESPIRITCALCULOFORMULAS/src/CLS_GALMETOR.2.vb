' Computes payroll concept amounts for pending days, captured compensations, and overtime, holiday
' and rest-day pay. Each public routine reads and writes Total, Cap1, Exento and Gravado on
' entries of the mCONCEPTOS collection, looked up by concept code. Taxable amounts are added to
' the PGR1 or PGR2 accumulators, and the overtime exempt totals are added to EXEN. The private
' SUB_ helpers return an array: index 0 is the amount, 1 the exempt part, 2 the taxable part and 3
' the running exempt total. Every routine catches its own exceptions and shows them in a message
' box, which leaves any values already written in place.
Partial Public Class CLS_GALMETOR : Implements I_FORMULARIO


#Region " CAPTURAS "
    ''' <summary>
    ''' When DPEND is captured with a nonzero Cap1, that day count is used. Otherwise it is derived
    ''' only for a worker with no perceptions in the previous period whose last movement is "A" or
    ''' "R" and is dated inside the previous period. In both cases concept 05 receives the days and
    ''' the days times SueldoDiario. The mANUALES, mSALDOS and mTIEMPoEXTRA parameters are not read.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' DPEND is cleared first, so a case that sets nothing leaves it at 0. Concept 05
                ' is not cleared, so it keeps whatever value it already held.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then

                    ' A captured value of zero leaves DPEND at 0 and does not touch 05.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'Hay diferencia de sueldos con el periodoanterior
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Both ends of the previous period are inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts days from the movement date to the start of the current
                            ' period. For example, a movement six days before the period start
                            ' gives 6 days, and 05 Total becomes 6 × SueldoDiario.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A negative count is clamped to 0, so concept 05 becomes 0 as well.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' The whole of 05 goes to PGR1 and is treated as fully taxable. This happens
                ' whether or not 05 was set earlier in this call.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When not captured, Total keeps the value already in the collection. The concept
                ' is fully exempt and is not added to PGR1.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured amount is copied into Total, and the concept is counted as fully
                ' taxable in PGR1.
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Follows the same pattern as concept 07: the captured amount is copied into
                ' Total, counted as fully taxable, and added to PGR1.
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Either uses the captured amount or tops concept 31 up to sixteen times SalarioMinimoZona.
    ''' The result goes to PGR2 rather than PGR1. For example, with a minimum of 200 the target is
    ''' 3200; if 31 totals 3000, 08A becomes 200.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SUELDOMINIMO, SUELDO_MENSUAL, COMPLEMENTO As Double

        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' LoadKardexBasico is called on the worker, but nothing it loads is read in this
                ' method.
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    SUELDOMINIMO = gPARAMS02.SalarioMinimoZona
                    'COMPLEMENTO.---------------------
                    SUELDO_MENSUAL = SUELDOMINIMO * 16
                    ' This depends on concept 31 being calculated before this method. A zero 31,
                    ' or one of sixteen minimum wages or more, leaves the complement at 0.
                    If .Item("31").Total <> 0 And .Item("31").Total < SUELDO_MENSUAL Then
                        .Item("08A").Total = (SUELDO_MENSUAL - .Item("31").Total)
                    End If
                End If

                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Groups the time-extra entries by week. Actual overtime hours are split into double and
    ''' triple hours. Then, for each week, doubles, triples, holidays (17), rest days (18) and fixed
    ''' hours (10C) are priced, drawing exemptions from a weekly cap held in UMA_. Only 10, EX10 and
    ''' 11 are reset here. Concepts 17, 18, 10C, EX17 and EX18 accumulate onto their existing
    ''' values.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim REMANENTE As Double 'Acumulador del remanente que cubre el monto de P002 al omitirse P003
            Dim EXENTO_ As Integer, UMA_ As Double, TOPE_ As Double, EXENTO As Double, UMA_DOBLE_ As Double, N_DOBLES_ As Integer
            Dim LISTA_HRS2 As CLS_TIEMPoEXTRA, SEMANA_ As Integer, SALARIO_MINIMO_ As Double
            Dim SUB_EXENTO As Double, SUB_HORAS_EXTRAS As Double(), SUB_DESCANSOS As Double(), SUB_FESTIVOS As Double(), SUB_HORAS_EXTRAS_FIJAS As Double()
            Dim SUB_HORAS_EXTRAS_TRIPLES_Actuales As Double()

            Dim p_P As CLS_PERIODO, p_Dias As Double
            Dim CumulativaAnterior As Double, nHorasTriples As Double

            With mCONCEPTOS
                '---------------------
                p_P = mPERIODO

                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                REMANENTE = 0
                '---
                Dim A_ As Integer = 0
                ' sHrs holds one summed record per week, keyed by the week number as a string.
                Dim sHrs As New CLS_TIEMPoEXTRA_COLLECTION()

                ' Grouping relies on entries of the same week being consecutive. A change of week
                ' starts a new record; otherwise the record is fetched from sHrs by key. SEMANA_
                ' starts at 0, so a first entry for week 0 goes straight to the lookup.
                For Each LISTA_HRS As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    ' A_ counts source entries, not weeks. It later becomes p_Dias, which is
                    ' passed to the helpers.
                    A_ += 1
                    If LISTA_HRS.Semana <> SEMANA_ Then
                        LISTA_HRS2 = New CLS_TIEMPoEXTRA
                        LISTA_HRS2.ClaveConcepto = LISTA_HRS.Semana.ToString
                    Else
                        LISTA_HRS2 = sHrs.Item(LISTA_HRS.Semana.ToString)
                    End If
                    With LISTA_HRS2
                        .DescansoActuales = .DescansoActuales + LISTA_HRS.DescansoActuales
                        .DescansoAnteriores = .DescansoAnteriores + LISTA_HRS.DescansoAnteriores
                        .DescansoTotal = .DescansoTotal + LISTA_HRS.DescansoTotal
                        .FestivoActual = .FestivoActual + LISTA_HRS.FestivoActual
                        .FestivoAnteriores = .FestivoAnteriores + LISTA_HRS.FestivoAnteriores
                        .FestivoTotal = .FestivoTotal + LISTA_HRS.FestivoTotal
                        .HorasExtraActuales = .HorasExtraActuales + LISTA_HRS.HorasExtraActuales
                        .HorasExtraAnteriores = .HorasExtraAnteriores + LISTA_HRS.HorasExtraAnteriores
                        .HorasExtraTotales = .HorasExtraTotales + LISTA_HRS.HorasExtraTotales

                        .HorasExtra_fijas = .HorasExtra_fijas + LISTA_HRS.HorasExtra_fijas
                        LISTA_HRS2.ClavePeriodo = LISTA_HRS.ClavePeriodo
                        LISTA_HRS2.Semana = LISTA_HRS.Semana

                        ' Add is called for every source entry, including when the record was
                        ' fetched from sHrs.
                        sHrs.Add(LISTA_HRS2)
                        SEMANA_ = LISTA_HRS.Semana
                    End With
                Next
                '*** verifica tope de exención con respecto a salario mínimo general o de la frontera
                SEMANA_ = 0
                ' The minimum wage is fetched once and used for every week.
                SALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                For Each LISTA_HRS As CLS_TIEMPoEXTRA In sHrs
                    ' The cap is rebuilt for each record. It is 10 minimum wages when the period
                    ' Categoria starts with "Q", and 5 otherwise. For example, a minimum of 200
                    ' gives 2000 or 1000.
                    EXENTO_ = IIf(Mid(p_P.Categoria, 1, 1) = "Q", 10, 5)
                    UMA_ = SALARIO_MINIMO_ * EXENTO_
                    ' The running exempt total restarts whenever the week differs from the last
                    ' week processed.
                    If LISTA_HRS.Semana <> SEMANA_ Then REMANENTE = 0
                    p_Dias = A_
                    'horas dobles que quepan en la UMA
                    N_DOBLES_ = IIf(Mid(p_P.Categoria, 1, 1) = "Q", 18, 9)
                    With LISTA_HRS
                        'ACTUALES horas dobles que quepan en la UMA y primeras nueve horas en las triples       
                        .HorasExtraDobles += IIf(LISTA_HRS.HorasExtraActuales >= N_DOBLES_, N_DOBLES_, LISTA_HRS.HorasExtraActuales)
                        'ACTUALES horas triples despues de las 9 horas dobles
                        .HorasExtraTriples += IIf(LISTA_HRS.HorasExtraActuales >= N_DOBLES_, LISTA_HRS.HorasExtraActuales - N_DOBLES_, 0)
                    End With

                    ' The truncated-week test reads LISTA_HRS2, the last record built by the
                    ' grouping loop, not the week being processed here.
                    If Not LISTA_HRS2.IsSemanaTrunca = True Then
                        '//***************************************//
                        '//            HORAS EXTRAS DOBLES        //
                        '//***************************************//
                        SUB_HORAS_EXTRAS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, LISTA_HRS.HorasExtraDobles, 0, p_Dias, REMANENTE)
                        With .Item("10")
                            .Cap1 += LISTA_HRS.HorasExtraDobles
                            .Total += SUB_HORAS_EXTRAS(0)
                            ' Index 3 of the result already includes the REMANENTE passed in, and
                            ' that value is then added to REMANENTE.
                            REMANENTE += SUB_HORAS_EXTRAS(3)
                            EXENTO = SUB_HORAS_EXTRAS(1)
                            ' When the exempt amount reaches the remaining cap, only the cap is
                            ' counted as exempt and the cap is used up. In this branch PGR1 is not
                            ' increased. For example, with UMA_ 1000 and an exempt amount of 1200,
                            ' EX10 gains 1000 and UMA_ becomes 0.
                            If EXENTO >= UMA_ Then
                                mCONCEPTOS.Item("EX10").Total += UMA_
                                .Exento += UMA_
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                UMA_ = 0
                            Else
                                ' Below the cap, the full exempt part is counted, the taxable part
                                ' goes to PGR1, and the cap shrinks. For example, 1000 minus an
                                ' exempt 300 leaves 700 for the later items of this week.
                                mCONCEPTOS.Item("EX10").Total += SUB_HORAS_EXTRAS(1)
                                mCONCEPTOS.Item("PGR1").Total += SUB_HORAS_EXTRAS(2)
                                .Exento += SUB_HORAS_EXTRAS(1)
                                mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                UMA_ = UMA_ - EXENTO
                                UMA_ = IIf(UMA_ <= 0, 0, UMA_)
                            End If
                        End With
                        '//***************************************//
                        '//           HORAS EXTRAS TRIPLES        //
                        '//***************************************//
                        SUB_HORAS_EXTRAS_TRIPLES_Actuales = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, LISTA_HRS.HorasExtraTriples)
                        With .Item("11")
                            .Cap1 += LISTA_HRS.HorasExtraTriples
                            .Total += SUB_HORAS_EXTRAS_TRIPLES_Actuales(0)
                            mCONCEPTOS.Item("PGR1").Total += SUB_HORAS_EXTRAS_TRIPLES_Actuales(2)
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                        End With


                        '//***************************************//
                        '//               FESTIVO                 //
                        '//***************************************//
                        SUB_FESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, LISTA_HRS.FestivoActual, 0, p_Dias, REMANENTE)
                        With .Item("17")
                            .Cap1 += LISTA_HRS.FestivoActual
                            .Total += SUB_FESTIVOS(0)
                            REMANENTE += SUB_FESTIVOS(3)
                            EXENTO = SUB_FESTIVOS(1)
                            ' With cap left, exemption stops at the cap. With no cap left and a
                            ' nonzero 17 total, 0.01 is recorded as exempt. No branch adds the
                            ' taxable part of 17 to PGR1.
                            If EXENTO >= UMA_ Then
                                If UMA_ > 0 Then
                                    mCONCEPTOS.Item("EX17").Total += UMA_
                                    mCONCEPTOS.Item("17").Exento += UMA_
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    UMA_ = 0
                                Else
                                    If mCONCEPTOS.Item("17").Total <> 0 Then
                                        mCONCEPTOS.Item("EX17").Total += 0.01
                                        mCONCEPTOS.Item("17").Exento += 0.01
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        UMA_ = 0
                                    End If
                                End If
                            Else
                                ' A nonzero exempt amount below the remaining cap is counted in
                                ' full, and the cap is reduced by it.
                                If EXENTO <> 0 Then
                                    mCONCEPTOS.Item("EX17").Total += EXENTO
                                    mCONCEPTOS.Item("17").Exento += EXENTO
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    UMA_ = UMA_ - EXENTO
                                    UMA_ = IIf(UMA_ <= 0, 0, UMA_)
                                Else
                                    If mCONCEPTOS.Item("17").Total <> 0 And EXENTO > 0 Then
                                        mCONCEPTOS.Item("EX17").Total += 0.01
                                        mCONCEPTOS.Item("17").Exento += 0.01
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        UMA_ = 0
                                    End If
                                End If
                            End If
                        End With

                        '//***************************************//
                        '//              DESCANSO                 //
                        '//***************************************//
                        SUB_DESCANSOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, LISTA_HRS.DescansoActuales, 0, p_Dias, REMANENTE)
                        With .Item("18")
                            .Cap1 += LISTA_HRS.DescansoActuales
                            .Total += SUB_DESCANSOS(0)
                            REMANENTE += SUB_DESCANSOS(3)
                            EXENTO = SUB_DESCANSOS(1)
                            If EXENTO >= UMA_ Then
                                mCONCEPTOS.Item("EX18").Total += UMA_
                                mCONCEPTOS.Item("18").Exento += UMA_
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                UMA_ = 0
                            Else
                                mCONCEPTOS.Item("EX18").Total += SUB_DESCANSOS(1)
                                mCONCEPTOS.Item("PGR1").Total += SUB_DESCANSOS(2)
                                mCONCEPTOS.Item("18").Exento += SUB_DESCANSOS(1)
                                mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                UMA_ = UMA_ - EXENTO
                                UMA_ = IIf(UMA_ <= 0, 0, UMA_)
                            End If
                        End With

                        '//***************************************//
                        '//         HORAS EXTRAS FIJAS            //
                        '//***************************************//
                        SUB_HORAS_EXTRAS_FIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, LISTA_HRS.HorasExtra_fijas, 0, p_Dias, REMANENTE)
                        With .Item("10C")
                            .Cap1 += LISTA_HRS.HorasExtra_fijas
                            .Total += SUB_HORAS_EXTRAS_FIJAS(0)
                            mCONCEPTOS.Item("EX10").Total += SUB_HORAS_EXTRAS_FIJAS(1)
                            mCONCEPTOS.Item("PGR1").Total += SUB_HORAS_EXTRAS_FIJAS(2)

                            .Exento += SUB_HORAS_EXTRAS_FIJAS(1)
                            .Gravado = .Total - .Exento
                            REMANENTE += SUB_HORAS_EXTRAS_FIJAS(3)
                        End With
                        ' SEMANA_ is only updated inside the truncated-week test. When that test
                        ' fails, REMANENTE is not reset by week.
                        SEMANA_ = LISTA_HRS.Semana
                    End If
                Next
                ' The totals are rolled into EXEN once, after all weeks are processed. EX17 and
                ' EX18 include any values they held before this call.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours as SueldoDiario / 8 × 3 × hours, all of it taxable. For example,
    ''' SueldoDiario 400 with 3 hours gives 50 × 3 × 3 = 450 in index 0 and index 2. Zero or
    ''' negative hours return all zeros. If an exception is caught, the function falls through and
    ''' returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim M As Double() = New Double(3) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    M(0) = .SueldoDiario / 8 * 3 * Horas
                    M(2) = M(0) ' si es una semana
                    M(2) = M(0)
                End If
            End With
            Return M
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours as SueldoDiario / 8 × 2 × hours. Pay at or below the minimum wage is
    ''' wholly exempt. Above it, half is exempt up to a cap of 10 or 5 minimum wages, and the passed
    ''' nExentos is overwritten. For example, with wage 400, minimum 200 and a non-"Q" category, the
    ''' cap is 1000; 9 hours give 900, split 450 exempt and 450 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim M As Double() = New Double(4) {}
        Dim UMA_ As Double
        Dim SALARIO_MINIMO_ As Double
        Dim p_Periodo As CLS_PERIODO

        Try
            With mTRABAJADOR
                p_Periodo = mPERIODO
                If Horas > 0 Then
                    SALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    nExentos = IIf(Mid(p_Periodo.Categoria, 1, 1) = "Q", 10, 5)
                    UMA_ = SALARIO_MINIMO_ * nExentos

                    M(0) = .SueldoDiario / 8 * 2 * Horas
                    If .SueldoDiario <= SALARIO_MINIMO_ Then
                        M(1) = M(0)
                        M(3) = M(0)
                    Else
                        If M(0) / 2 <= UMA_ Then
                            M(1) = M(0) / 2
                            M(2) = M(0) / 2
                            M(3) = M(0) / 2
                        Else
                            M(1) = UMA_
                            M(2) = M(0) - UMA_
                            M(3) = UMA_
                        End If
                    End If
                    ' Limits the exempt part so that the week's running total stays within the
                    ' cap. For example, AcumEx 700 plus 450 exceeds 1000, so index 1 becomes 300
                    ' and index 3 becomes 1000. Index 2 is left unchanged.
                    If AcumEx + M(3) > UMA_ Then
                        M(1) = UMA_ - AcumEx
                        If M(1) < 0 Then M(1) = 0
                        M(3) = UMA_
                    Else
                        M(3) = AcumEx + M(3)
                    End If
                End If
            End With
            Return M
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Uses the same split and running-cap rules as the doubles helper. The differences are the
    ''' rate, SueldoDiario / 7 × 2 × hours, and a cap fixed at 5 minimum wages whatever the
    ''' category. For example, wage 350 with 2 hours gives 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim M As Double() = New Double(4) {}
        Dim UMA_ As Double
        Dim SALARIO_MINIMO_ As Double
        Dim p_Periodo As CLS_PERIODO

        Try
            With mTRABAJADOR
                p_Periodo = mPERIODO
                If Horas > 0 Then
                    SALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    UMA_ = SALARIO_MINIMO_ * 5
                    M(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= SALARIO_MINIMO_ Then
                        M(1) = M(0)
                        M(3) = M(0)
                    Else
                        If M(0) / 2 <= UMA_ Then
                            M(1) = M(0) / 2
                            M(2) = M(0) / 2
                            M(3) = M(0) / 2
                        Else
                            M(1) = UMA_
                            M(2) = M(0) - UMA_
                            M(3) = UMA_
                        End If
                    End If
                    If AcumEx + M(3) > UMA_ Then
                        M(1) = UMA_ - AcumEx
                        If M(1) < 0 Then M(1) = 0
                        M(3) = UMA_
                    Else
                        M(3) = AcumEx + M(3)
                    End If
                End If
            End With
            Return M
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices rest days as SueldoDiario × 2 × days. The exempt cap is 5 minimum wages times
    ''' nExentos, which is the value the caller passes in. For example, with a minimum of 200 and
    ''' nExentos 2, the cap is 2000. The exempt and taxable split then follows the doubles helper.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim M As Double() = New Double(4) {}
        Dim UMA_ As Double
        Dim SALARIO_MINIMO_ As Double
        Dim p_Periodo As CLS_PERIODO

        Try
            With mTRABAJADOR
                p_Periodo = mPERIODO

                If Dias > 0 Then
                    SALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    UMA_ = SALARIO_MINIMO_ * 5 * nExentos
                    M(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SALARIO_MINIMO_ Then
                        M(1) = M(0)
                        M(3) = M(0)
                    Else
                        If M(0) / 2 <= UMA_ Then
                            M(1) = M(0) / 2
                            M(2) = M(0) / 2
                            M(3) = M(0) / 2
                        Else
                            M(1) = UMA_
                            M(2) = M(0) - UMA_
                            M(3) = UMA_
                        End If
                    End If
                    If AcumEx + M(3) > UMA_ Then
                        M(1) = UMA_ - AcumEx
                        If M(1) < 0 Then M(1) = 0
                        M(3) = UMA_
                    Else
                        M(3) = AcumEx + M(3)
                    End If

                End If
            End With
            Return M
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices holidays as SueldoDiario × 2 × days. The per-day cap is recomputed from the
    ''' rounded-up day count, which replaces the nExentos argument. The split and the running-total
    ''' limit match the other helpers.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim M As Double() = New Double(4) {}
        Dim UMA_ As Double
        Dim SALARIO_MINIMO_ As Double
        Dim p_Periodo As CLS_PERIODO

        Try
            With mTRABAJADOR
                p_Periodo = mPERIODO
                If Dias > 0 Then
                    SALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds the day count up to a whole number: 1.5 gives 2, and 2 stays 2. The
                    ' cap then allows 5 minimum wages per started day.
                    nExentos = IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0), Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    UMA_ = SALARIO_MINIMO_ * 5 * nExentos
                    M(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SALARIO_MINIMO_ Then
                        M(1) = M(0)
                        M(3) = M(0)
                    Else
                        If M(0) / 2 <= UMA_ Then
                            M(1) = M(0) / 2
                            M(2) = M(0) / 2
                            M(3) = M(0) / 2
                        Else
                            M(1) = UMA_
                            M(2) = M(0) - UMA_
                            M(3) = UMA_
                        End If
                    End If
                    If AcumEx + M(3) > UMA_ Then
                        M(1) = UMA_ - AcumEx
                        If M(1) < 0 Then M(1) = 0
                        M(3) = UMA_
                    Else
                        M(3) = AcumEx + M(3)
                    End If

                End If
            End With
            Return M
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured amount is copied into Total. Concept 10A is counted as fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1

                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function


#End Region


End Class
