' Computes the income concepts of one worker's payroll run, working in place on a concept
' collection keyed by code. Each function reads captured inputs (Capturado, Cap1 to Cap3), writes
' Total, Exento and Gravado, and most add the taxable amount to the running PGR1 total. DVIG is a
' shared day count: p_01_Sueldo reads it or, when captured, overwrites it, and p_02_SeptimoDia
' reads it and then adds its own days, so the order of those two calls changes both results. The
' overtime function folds weekly records into one aggregate. Private helpers then split each kind
' of overtime into a {total, exempt, taxable} array, and an exempt cap is carried from one kind to
' the next.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "CONCEPTOS DE INGRESOS"

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Salary is days times SueldoDiario. With no capture, the day count comes from DVIG, e.g. DVIG
    ''' 6 and SueldoDiario 200 give 1200. A captured Cap1 is taken as days and replaces DVIG. A
    ''' captured Cap2 is taken as a ready amount and leaves DVIG untouched.
    ''' </summary>
    Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DVIG is overwritten here, not added to, so any days already added to
                            ' it before this call are lost.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 mirrors the days used, so the captured field shows the same count
                        ' the salary was computed from.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    ' Salary has no exempt part, so the whole Total is taxable and flows into
                    ' PGR1.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed. The concepts keep whatever was written before the
            ' failing step, and the function returns Nothing.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The seventh-day concept is either captured (Cap1 as days, Cap2 or Cap3 as a ready amount,
    ''' checked in that order) or derived from DVIG. Captured days and derived days are both added
    ''' to DVIG, so any later reader of DVIG sees the extra day.
    ''' </summary>
    Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")


                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DVIG.Total arrives as Object, so the multiplication is late-bound and the
                    ' result is converted with CDbl.
                    Dim mMonto As Object = mCONCEPTOS.Item("DVIG").Total
                    ' The factor is about one sixth: DVIG 6 gives Cap1 ≈ 1.0, so Total ≈ one
                    ' SueldoDiario, and DVIG then becomes ≈ 7.
                    .Cap1 = CDbl(mMonto * 0.16666666666666674)
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - _
                                                mCONCEPTOS.Item("02").Exento
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("02").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The days come from DPXP when not captured, e.g. DPXP 5 and SueldoDiario 200 give 1000. A
    ''' captured Cap1 is taken as the amount itself, not as days. Unlike the other concepts here,
    ''' this one does not add to PGR1.
    ''' </summary>
    Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount, with no Capturado check. If all
    ''' three are zero, Total keeps whatever it held on entry, and that value is still added to
    ''' PGR1.
    ''' </summary>
    Function p_03_BonificacionAnual(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured, nonzero Cap1 sets Total, as Cap1 times gPARAMS02.CuartosExtras from the
    ''' global module; e.g. 3 units at 50 give 150. Otherwise Total keeps its previous value and is
    ''' still added to PGR1.
    ''' </summary>
    Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days are paid as days times SueldoDiario. The days come from a captured Cap1 or from
    ''' the gap between the worker's last movement and the period start. DPEND is reset first, so it
    ''' stays 0 when neither path applies. Concept 05 is only assigned inside those paths, so
    ''' otherwise its prior Total is carried into PGR1.
    ''' </summary>
    Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0  ' MOVEMOS EL CONCEPTO A CERO 
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then  ' Carga Automaticamente los Conceptos..
                        ' ESTE VALOR INCLUYE EL ANGUINALDO..
                        '  VARIABLE tasa dias vacaciones . + Prima vacacional
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.16666
                        ' The inflated day count, not the raw Cap1, is stored as 05's Cap1, e.g.
                        ' Cap1 6 gives 6.99996 days, which at 200 a day is about 1399.99.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The automatic case requires that nothing was paid last period and that the
                    ' last movement is "A" or "R". The movement date must also fall inside the
                    ' previous period, inclusive at both ends.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And
                       (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' ESTE VALOR INCLUYE EL ANGUINALDO..
                            '  VARIABLE tasa dias vacaciones . + Prima vacacional
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov,
                                                            mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to 0 days.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If

                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the annual bonus: the first nonzero of Cap1, Cap2 and Cap3 wins, and if all are
    ''' zero the prior Total is kept and added to PGR1.
    ''' </summary>
    Function p_06_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime is split into double hours (10), triple hours (11), holiday (17) and rest days
    ''' (18), each with an EX bucket. The exempt amounts are summed into EXEN. Concepts are updated
    ''' in place; the function returns Nothing both on a missing collection and on normal
    ''' completion.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without weekly records nothing is cleared or computed, and the concepts keep their
        ' previous values.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing
        Try

            With mCONCEPTOS
                ' Only these Totals are cleared; Cap1 and Exento of 10, 17 and 18 are
                ' added to below, so they keep whatever they held on entry; 11 is assigned.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                ' A fresh CLS_TIEMPoEXTRA is used as the accumulator, so every sum starts from its
                ' default values.
                Dim lTiempos As New CLS_TIEMPoEXTRA
                ' Folds every weekly record into one aggregate. Total counts how often Semana
                ' differs from the previous record's; the first record is not counted.
                ' ClavePeriodo and Semana end as the last record's values.
                Dim lPrimero As Boolean = True
                For Each lConcepto As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With lConcepto
                        lTiempos.DescansoActuales += .DescansoActuales
                        lTiempos.DescansoAnteriores += .DescansoAnteriores
                        lTiempos.DescansoTotal += .DescansoTotal
                        lTiempos.FestivoActual += .FestivoActual
                        lTiempos.FestivoAnteriores += .FestivoAnteriores
                        lTiempos.FestivoTotal += .FestivoTotal
                        lTiempos.HorasExtraActuales += .HorasExtraActuales
                        lTiempos.HorasExtraAnteriores += .HorasExtraAnteriores
                        lTiempos.HorasExtraTotales += .HorasExtraTotales
                        lTiempos.ClavePeriodo = .ClavePeriodo
                        lTiempos.Total += IIf(lPrimero OrElse lTiempos.Semana = .Semana, 0, 1)
                        lTiempos.Semana = .Semana
                        lPrimero = False
                    End With
                Next
                Dim mHorasExtraAnteriores As Double = 0  ' Variable que guarda la hora extra anterior para cambiar los exentos
                ' Up to 18 hours are paid as double time; hours above that go to triple time.
                Dim mHorasDiaDobleExentos As Integer = 18
                ' More than one week in the records doubles the exempt cap, e.g. records for weeks
                ' 1 and 2 give Total 1, so two caps apply; a single week gives one.
                Dim mNumeroExentos As Double = IIf(lTiempos.Total > 0, 2, 1)

                Dim mDomingo As Double
                Dim mDiasDobleDescanso As Double
                Dim mDiasTripleDescanso As Double
                Dim mHorasTriplesAnteriores As Double
                Dim mDomingoTriple As Double
                Dim lHorasExtraTriple() As Double
                Dim mHorasExtraDoble() As Double
                Dim lFestivo() As Double
                Dim lDescanso() As Double
                Dim mHorasCalculo As Double


                ' Total was only needed to choose mNumeroExentos and is reset here before the
                ' aggregate is used further.
                lTiempos.Total = 0   ' LOS EXCEDENTE DE LAS HRS DEL FST
                ' When the aggregate is not a truncated week, the current-period fields (Actuales,
                ' FestivoActual, DescansoActuales) are used. Otherwise the Anteriores fields are
                ' used.
                If lTiempos.IsSemanaTrunca = False Then
                    If lTiempos.HorasExtraActuales > mHorasDiaDobleExentos Then
                        mHorasCalculo = mHorasDiaDobleExentos
                        ' MontoAnterior is 0, so the double-time cap starts unused; the exempt
                        ' amount returned here is then carried into the holiday and rest-day caps.
                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo, 0,
                                                                      mNumeroExentos)
                        With mCONCEPTOS
                            .Item("10").Cap1 += mHorasCalculo
                            .Item("10").Total += mHorasExtraDoble(0)
                            .Item("EX10").Total += mHorasExtraDoble(1)

                            .Item("PGR1").Total += mHorasExtraDoble(2)

                            .Item("10").Exento += mHorasExtraDoble(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End With


                        ' Only the hours above 18 go to triple time, e.g. 22 hours give 18 double
                        ' and 4 triple.
                        mHorasCalculo = lTiempos.HorasExtraActuales - mHorasDiaDobleExentos

                        ' A nonzero captured 11.Cap1 overrides the computed excess hours.
                        If mCONCEPTOS.Item("11").Cap1 <> 0 Then mHorasCalculo = mCONCEPTOS.Item("11").Cap1

                        lHorasExtraTriple =
                            SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasCalculo)

                        With mCONCEPTOS
                            .Item("11").Cap1 = mHorasCalculo
                            .Item("11").Total += lHorasExtraTriple(0)

                            .Item("PGR1").Total += lHorasExtraTriple(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        End With
                    Else
                        mHorasCalculo = lTiempos.HorasExtraActuales
                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo, 0,
                                                                      mNumeroExentos)
                        With mCONCEPTOS
                            .Item("10").Cap1 += mHorasCalculo
                            .Item("10").Total += mHorasExtraDoble(0)
                            .Item("EX10").Total += mHorasExtraDoble(1)

                            .Item("PGR1").Total += mHorasExtraDoble(2)

                            .Item("10").Exento += mHorasExtraDoble(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End With
                        ' At 18 hours or less, triple time is paid only when 11.Cap1 was captured
                        ' with hours.
                        If .Item("11").Cap1 <> 0 Then
                            mHorasCalculo = .Item("11").Cap1
                            lHorasExtraTriple =
                                SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasCalculo)
                            With mCONCEPTOS
                                .Item("11").Cap1 = mHorasCalculo
                                .Item("11").Total += lHorasExtraTriple(0)

                                .Item("PGR1").Total += lHorasExtraTriple(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            End With
                        End If
                    End If
                    ' The manual amount in Cap2 replaces the computed total. SUB_FESTIVO_ is still
                    ' called so that the exempt part, and the cap left for rest days, are computed
                    ' from the holiday hours.
                    If .Item("17").Cap2 <> 0 Then  ' SI EL FESTIVO ES MANUAL
                        mHorasCalculo = lTiempos.FestivoActual
                        lFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasCalculo, mHorasExtraDoble(1),
                                                mNumeroExentos)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += lFestivo(1)

                        ' PGR1 receives the manual amount minus its exempt part, e.g. Cap2 1000
                        ' with 300 exempt adds 700.
                        .Item("PGR1").Total += .Item("17").Cap2 - lFestivo(1)

                        .Item("17").Exento += lFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        mHorasCalculo = lTiempos.FestivoActual
                        lFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                                mHorasCalculo,
                                                mHorasExtraDoble(1), mNumeroExentos)
                        With mCONCEPTOS
                            .Item("17").Cap1 += mHorasCalculo
                            .Item("17").Total += lFestivo(0)
                            .Item("EX17").Total += lFestivo(1)

                            .Item("PGR1").Total += lFestivo(2)

                            .Item("17").Exento += lFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End With

                    End If
                    mHorasCalculo = lTiempos.DescansoActuales
                    ' The exempt amounts already given to double time and holidays are passed in,
                    ' so rest days only get what remains of the shared cap.
                    lDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasCalculo, mHorasExtraDoble(1) +
                                              lFestivo(1), mNumeroExentos)
                    With mCONCEPTOS
                        .Item("18").Cap1 += mHorasCalculo
                        .Item("18").Total += lDescanso(0)
                        .Item("EX18").Total += lDescanso(1)

                        .Item("PGR1").Total += lDescanso(2)

                        .Item("18").Exento += lDescanso(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With

                Else ' CALCULO DE LOS DIAS ANTERIORES
                    ' The previous-period path calls each helper twice. The first call's results
                    ' are kept in locals and fed into the second call, and only the second call's
                    ' amounts are posted. Exento and Gravado of 10, 17 and 18 are not updated on
                    ' this path.
                    If lTiempos.HorasExtraAnteriores > mHorasDiaDobleExentos Then
                        mHorasCalculo = mHorasDiaDobleExentos
                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo, 0,
                                                                      mNumeroExentos)
                        mHorasExtraAnteriores = mHorasExtraDoble(0)
                        mDomingo = mHorasExtraDoble(1)
                        mDiasDobleDescanso = mHorasExtraDoble(2)

                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo,
                                                                      mDomingo, mNumeroExentos)
                        With mCONCEPTOS
                            .Item("10").Cap1 += mHorasCalculo
                            .Item("10").Total += mHorasExtraDoble(0)
                            .Item("EX10").Total += mHorasExtraDoble(1)

                            .Item("PGR1").Total += mHorasExtraDoble(2)
                        End With

                        mHorasCalculo = lTiempos.HorasExtraAnteriores - mHorasDiaDobleExentos
                        lHorasExtraTriple =
                            SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasCalculo)

                        mHorasTriplesAnteriores = lHorasExtraTriple(0)
                        mDomingoTriple = lHorasExtraTriple(1)
                        mDiasTripleDescanso = lHorasExtraTriple(2)

                    Else
                        mHorasCalculo = lTiempos.HorasExtraAnteriores
                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo, 0,
                                                                      mNumeroExentos)
                        mHorasExtraAnteriores = mHorasExtraDoble(0)
                        mDomingo = mHorasExtraDoble(1)
                        mDiasDobleDescanso = mHorasExtraDoble(2)

                        mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasCalculo,
                                                                      mDomingo, mNumeroExentos)
                        With mCONCEPTOS
                            .Item("10").Cap1 += mHorasCalculo
                            .Item("10").Total += mHorasExtraDoble(0)
                            .Item("EX10").Total += mHorasExtraDoble(1)

                            .Item("PGR1").Total += mHorasExtraDoble(2)
                        End With
                    End If
                    ' In this path a manual holiday amount only sets Total; neither EX17 nor PGR1
                    ' is changed.
                    If .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        mHorasCalculo = lTiempos.FestivoAnteriores
                        lFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                                mHorasCalculo,
                                                mHorasExtraDoble(1), mNumeroExentos)
                        mHorasExtraAnteriores = lFestivo(0)
                        mDomingo = lFestivo(1)
                        mDiasDobleDescanso = lFestivo(2)

                        ' The second holiday call passes the first call's total (lFestivo(0)) as
                        ' MontoAnterior, which lowers the exempt cap used for the posted amounts.
                        lFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                                mHorasCalculo,
                                                mHorasExtraAnteriores, mNumeroExentos)
                        With mCONCEPTOS
                            .Item("17").Cap1 += mHorasCalculo
                            .Item("17").Total += lFestivo(0)
                            .Item("EX17").Total += lFestivo(1)

                            .Item("PGR1").Total += lFestivo(2)
                        End With
                    End If
                    mHorasCalculo = lTiempos.DescansoAnteriores
                    ' The rest-day calls follow the same pattern: first with the double and
                    ' holiday exempt amounts, then with the first call's total as MontoAnterior.
                    lDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                              mHorasCalculo,
                                              mHorasExtraDoble(1) + lFestivo(1), mNumeroExentos)

                    mHorasExtraAnteriores = lDescanso(0)
                    mDomingo = lDescanso(1)
                    mDiasDobleDescanso = lDescanso(2)

                    lDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                              mHorasCalculo,
                                              mHorasExtraAnteriores, mNumeroExentos)
                    With mCONCEPTOS
                        .Item("18").Cap1 += mHorasCalculo
                        .Item("18").Total += lDescanso(0)
                        .Item("EX18").Total += lDescanso(1)

                        .Item("PGR1").Total += lDescanso(2)
                    End With

                End If
                ' EX17 and EX18 are not cleared at the start, so their values on entry are added
                ' to EXEN as well.
                .Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                .Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                .Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple time is three times the hourly rate (SueldoDiario / 8) and is fully taxable, e.g.
    ''' SueldoDiario 200 and 4 hours give 300 total, 0 exempt and 300 taxable. Zero or negative
    ''' hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim Monto(3) As Double '0= TOTAL - 1 EXENTOS - 2= GRAVADOS
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Monto(0) = (.SueldoDiario / 8) * 3 * Horas
                    Monto(2) = Monto(0)
                    Monto(2) = Monto(0)
                End If
            End With
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double time is two times the hourly rate (SueldoDiario / 8). A worker at or below the
    ''' GetSalarioMinimo_ value gets it fully exempt. Otherwise half is exempt up to a cap of that
    ''' value times 5 times nExentos, and the rest is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                Horas As Double,
                                                MontoAnterior As Double, nExentos As Integer) As Double()
        Dim Monto(3) As Double '0= TOTAL - 1 EXENTOS - 2= GRAVADOS

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mMontoMaximoExentos As Double = mSalarioMinimo * 5 * nExentos
                    Monto(0) = (.SueldoDiario / 8) * 2 * Horas
                    If .SueldoDiario <= mSalarioMinimo Then
                        Monto(1) = Monto(0)
                    ElseIf (Monto(0) / 2) <= mMontoMaximoExentos Then
                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                    Else
                        Monto(1) = mMontoMaximoExentos
                        Monto(2) = (Monto(0) - mMontoMaximoExentos)
                    End If
                End If
                Return Monto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A rest day pays twice SueldoDiario per day. MontoAnterior (exempt already granted) is taken
    ''' off the cap and the cap is floored at 0, so earlier concepts can use it up entirely.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double,
                                   MontoAnterior As Double,
                                   nExentos As Double) As Double()
        Dim Monto(3) As Double '0= TOTAL - 1 EXENTOS - 2= GRAVADOS

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: minimum 200, nExentos 1 and 900 already exempt leave a cap of 100.
                    ' One day at 400 pays 800, and half is 400, which exceeds the cap, so 100 is
                    ' exempt and 700 taxable.
                    Dim mMontoMaximoExentos As Double = Math.Max(0.0, mSalarioMinimo * 5 * nExentos - MontoAnterior)

                    Monto(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= mSalarioMinimo Then
                        Monto(1) = Monto(0)
                    ElseIf (Monto(0) / 2) <= mMontoMaximoExentos Then
                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                    Else
                        Monto(1) = mMontoMaximoExentos
                        Monto(2) = (Monto(0) - mMontoMaximoExentos)
                    End If
                End If
                Return Monto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, but nExentos is replaced by the number of days rounded up, so
    ''' the caller's value has no effect when Dias &gt; 0.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double,
                                  MontoAnterior As Double,
                                  nExentos As Double) As Double()
        Dim Monto(3) As Double '0= TOTAL - 1 EXENTOS - 2= GRAVADOS

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The day count is rounded up, e.g. 1.5 days give 2 caps and 2.0 days give 2.
                    nExentos = IIf((Dias - CDbl(Math.Truncate(CDec(Dias)))) > 0,
                                   Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                    Dim mMontoMaximoExentos As Double = Math.Max(0.0, mSalarioMinimo * 5 * nExentos - MontoAnterior)

                    Monto(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= mSalarioMinimo Then
                        Monto(1) = Monto(0)
                    ElseIf (Monto(0) / 2) <= mMontoMaximoExentos Then
                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                    Else
                        Monto(1) = mMontoMaximoExentos
                        Monto(2) = (Monto(0) - mMontoMaximoExentos)
                    End If
                End If

                Return Monto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 as the bonus and commission concepts. Only
    ''' the concept collection is read, and if no capture is set the prior Total is still added to
    ''' PGR1.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
