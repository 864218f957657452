' Computes one worker's pay concepts for a period. Each routine writes Total, Exento (exempt) and
' Gravado (taxable) into entries of a shared concept collection, keyed by code strings. The
' overtime routines first merge the captured overtime records by week. They then split each week's
' hours into doubles (the first 9) and triples. Double, holiday and rest-day amounts go through
' helpers that return an array of total, exempt, taxable and running exempt amount. The running
' exempt value passes from call to call, so one cap is shared across those kinds of pay. The
' routines for codes ending in R write to a parallel set of codes and add nothing to PGR1.
' p_10C_R_HORAS_EXTRAS_FIJAS_ reads 10R, 17R and 18R, so p_10_R_HORAS_EXTRAS_ must run before it.
Option Strict Off
Option Explicit On
Imports System.Math
Imports CALCULO
Imports CONFIGURACION




Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 08R is captured, Total is Cap1 days at twice the daily wage plus the flat amount Cap2.
    ''' For example, SueldoDiario 300, Cap1 2 and Cap2 50 give 2 * 600 + 50 = 1250. When 08R is not
    ''' captured, Total keeps whatever value it held on entry.
    ''' </summary>
    Public Function p_08_R_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                If .Item(("08R")).Capturado Then
                    .Item(("08R")).Total = .Item(("08R")).Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item(("08R")).Cap2
                End If

                ' The whole amount is treated as taxable, so Gravado ends equal to Total.
                .Item(("08R")).Exento = 0

                .Item(("08R")).Gravado = .Item(("08R")).Total - .Item(("08R")).Exento


            End With


        Catch ex As Exception

            ' Any failure is reported with the routine name and swallowed, so 08R may be left
            ' partly updated.
            MessageBox.Show("p_08_R_DescDespensa : " & ex.Message)
        End Try
    End Function


#Region "Hrs Extra"


    ''' <summary>
    ''' Nothing is done when no overtime collection is passed. Only the Totals of 10, EX10 and 11
    ''' are reset here. Cap1 and Exento of 10 and 11, and every field of 17, 18, EX17, EX18, PGR1
    ''' and EXEN, are added onto the values they held on entry.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'TOMADO DE LA FUNCION EXCEL
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try


            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTIEMPO As CLS_TIEMPoEXTRA
            With mCONCEPTOS
                ' These resets let the per-week loop below sum into 10, EX10 and 11 with +=.
                .Item(("10")).Total = 0
                .Item(("EX10")).Total = 0
                .Item(("11")).Total = 0


                ' This running exempt total crosses weeks and kinds of pay. The helpers read it as
                ' AcumEx, and their slot 3 replaces it after doubles, holiday or rest-day pay with
                ' a positive quantity.
                Dim mExentoAcumulado As Double
                'COMO PUEDE CAPTURARSE POR VARIAS SEMANAS
                'SE NECESITA CONCENTRAR DE DIFERENTES SEMANAS
                mExentoAcumulado = 0
                Dim mColHEXtra As New CLS_TIEMPoEXTRA_COLLECTION
                Dim mHEX As CLS_TIEMPoEXTRA
                Dim mSemana As Integer
                Dim mHEXSem As CLS_TIEMPoEXTRA
                ' The records are merged by week. A change of week number from the previous record
                ' starts a new accumulator keyed by the week's text. The same week fetches the
                ' accumulator already stored under that key. Records of one week must therefore be
                ' adjacent to be merged.
                For Each mHEX In mCONCEPTOSHrs
                    If mHEX.Semana <> mSemana Then
                        mHEXSem = New CLS_TIEMPoEXTRA
                        mHEXSem.ClaveConcepto = mHEX.Semana.ToString
                    Else
                        mHEXSem = mColHEXtra.Item(mHEX.Semana.ToString)
                    End If
                    With mHEXSem
                        .DescansoActuales += mHEX.DescansoActuales
                        .DescansoAnteriores += mHEX.DescansoAnteriores
                        .DescansoTotal += mHEX.DescansoTotal

                        .FestivoActual += mHEX.FestivoActual
                        .FestivoAnteriores += mHEX.FestivoAnteriores
                        .FestivoTotal += mHEX.FestivoTotal


                        .HorasExtraActuales += mHEX.HorasExtraActuales
                        .HorasExtraAnteriores += mHEX.HorasExtraAnteriores
                        .HorasExtraTotales += mHEX.HorasExtraTotales

                    End With
                    ' The period key and week number come from the last record merged into the
                    ' accumulator.
                    mHEXSem.ClavePeriodo = mHEX.ClavePeriodo
                    mHEXSem.Semana = mHEX.Semana
                    mColHEXtra.Add(mHEXSem)

                    ' The week just handled is kept so the next record can tell whether it starts
                    ' a new week.
                    mSemana = mHEX.Semana

                Next

                Dim mDoblesVeces As Double
                Dim mTriplesVeces As Double
                Dim mMAximoDobles As Integer
                Dim mHEXTriples As Double()
                Dim mHEXDobles As Double()
                Dim mHEXFestivos As Double()
                Dim mHEXDescanso As Double()

                ' Each merged week's current hours are split at mMAximoDobles, which is 9 here
                ' because mDoblesVeces is 1. For example, 12 hours give 9 doubles and 3 triples,
                ' and 6 hours give 6 doubles and 0 triples.
                For Each mHEX In mColHEXtra
                    mDoblesVeces = 1
                    mMAximoDobles = 9 * mDoblesVeces

                    mHEX.HorasExtraDobles += IIf(mHEX.HorasExtraActuales >= mMAximoDobles, mMAximoDobles, mHEX.HorasExtraActuales)
                    mHEX.HorasExtraTriples += IIf(mHEX.HorasExtraActuales >= mMAximoDobles, mHEX.HorasExtraActuales - mMAximoDobles, 0)

                    ' Pay is posted only while mHEXSem.IsSemanaTrunca is False. Otherwise the
                    ' week's hours are split but no concept is touched.
                    If Not mHEXSem.IsSemanaTrunca Then
                        'HRS EXTRA DOBLES 
                        mHEXDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHEX.HorasExtraDobles, 0, mDoblesVeces, mExentoAcumulado)
                        ' Double-time pay is posted three ways: hours to Cap1 and the amount to
                        ' the Total of 10, the exempt part (slot 1) to EX10, and the taxable part
                        ' (slot 2) to PGR1.
                        mCONCEPTO = .Item(("10"))
                        With mCONCEPTO
                            .Cap1 += mHEX.HorasExtraDobles
                            .Total += mHEXDobles(0)
                        End With
                        mCONCEPTO = .Item(("EX10"))
                        mCONCEPTO.Total += mHEXDobles(1)

                        'Hrs extra dobles probables
                        mCONCEPTO = .Item(("PGR1"))
                        mCONCEPTO.Total += mHEXDobles(2)


                        ' The Exento of 10 grows in step with EX10, and Gravado is recomputed from
                        ' the running Total. After this, when double hours are positive, the
                        ' running exempt total takes slot 3.
                        .Item(("10")).Exento += mHEXDobles(1)
                        .Item(("10")).Gravado = .Item(("10")).Total - .Item(("10")).Exento
                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.HorasExtraDobles > 0 Then mExentoAcumulado = mHEXDobles(3)


                        'HRS EXTRA TRIPLES
                        mHEXTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHEX.HorasExtraTriples)
                        ' Triple-time pay is the daily wage divided by 8, times 3, times the
                        ' hours. For example, a wage of 400 and 3 hours give 50 * 3 * 3 = 450. It
                        ' goes to 11, and slot 2 adds the same amount to PGR1.
                        mCONCEPTO = .Item(("11"))
                        With mCONCEPTO
                            .Cap1 += mHEX.HorasExtraTriples
                            .Total += mHEXTriples(0)
                        End With

                        'Hrs extra triples probables
                        mCONCEPTO = .Item(("PGR1"))

                        mCONCEPTO.Total += mHEXTriples(2)

                        ' Triples never use the exempt cap: Exento stays 0 and the running exempt
                        ' total is not updated.
                        .Item(("11")).Exento = 0
                        .Item(("11")).Gravado = .Item(("11")).Total - .Item(("11")).Exento

                        '1 NO SE SUMAN AL ACUMULADO EXENTO
                        'HRS EXTR FESTIVOS
                        mHEXFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHEX.FestivoActual, 0, mDoblesVeces, mExentoAcumulado)
                        ' Holiday days go through SUB_FESTIVO_ with the current running exempt
                        ' total. The result is posted to 17, EX17 and PGR1 in the same way as
                        ' doubles.
                        mCONCEPTO = .Item(("17"))
                        With mCONCEPTO
                            .Cap1 += mHEX.FestivoActual
                            .Total += mHEXFestivos(0)
                        End With
                        mCONCEPTO = .Item(("EX17"))
                        mCONCEPTO.Total += mHEXFestivos(1)

                        'Hrs extra festivos probables
                        mCONCEPTO = .Item(("PGR1"))
                        mCONCEPTO.Total += mHEXFestivos(2)

                        ' When holiday days are positive, slot 3 replaces the running total, so
                        ' the rest-day call that follows sees the exempt amount already used.
                        .Item(("17")).Exento += mHEXFestivos(1)
                        .Item(("17")).Gravado = .Item(("17")).Total - .Item(("17")).Exento
                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.FestivoActual > 0 Then mExentoAcumulado = mHEXFestivos(3)


                        'HRS EXTRA DESCANSO
                        mHEXDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHEX.DescansoActuales, 0, mDoblesVeces, mExentoAcumulado)
                        ' Rest-day days go through SUB_DESCANSO_ and are posted to 18, EX18 and
                        ' PGR1. The unary plus on Cap1 has no effect on the value.
                        mCONCEPTO = .Item(("18"))
                        With mCONCEPTO
                            .Cap1 += +mHEX.DescansoActuales
                            .Total += mHEXDescanso(0)
                        End With
                        mCONCEPTO = .Item(("EX18"))
                        mCONCEPTO.Total += mHEXDescanso(1)

                        'Hrs extra descanso probables
                        mCONCEPTO = .Item(("PGR1"))
                        mCONCEPTO.Total += mHEXDescanso(2)


                        .Item(("18")).Exento += mHEXDescanso(1)
                        .Item(("18")).Gravado = .Item(("18")).Total - .Item(("18")).Exento
                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.DescansoActuales > 0 Then mExentoAcumulado = mHEXDescanso(3)
                    End If
                Next


                ' After all weeks, the exempt totals of doubles, holidays and rest days are added
                ' onto EXEN. EXEN is not reset, so the additions build on its entry value.
                mCONCEPTO = .Item(("EXEN"))
                mCONCEPTO.Total += .Item(("EX10")).Total

                mCONCEPTO = .Item(("EXEN"))
                mCONCEPTO.Total += .Item(("EX17")).Total

                mCONCEPTO = .Item(("EXEN"))
                mCONCEPTO.Total += .Item(("EX18")).Total

            End With

        Catch ex As Exception

            ' An error is shown and swallowed, leaving whatever concepts were already updated.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same merge-and-split flow as p_10_HORAS_EXTRAS_ on the R codes.
    ''' Differences: only 10R and 11R Totals are reset, and the exempt part is written straight into
    ''' Exento of 10R, 17R and 18R. Nothing goes to EX concepts, PGR1 or EXEN.
    ''' </summary>
    Overridable Function p_10_R_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'TOMADO DE LA FUNCION EXCEL
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try


            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTIEMPO As CLS_TIEMPoEXTRA
            With mCONCEPTOS
                .Item(("10R")).Total = 0
                .Item(("11R")).Total = 0
                'COMO PUEDE CAPTURARSE POR VARIAS SEMANAS
                'SE NECESITA CONCENTRAR DE DIFERENTES SEMANAS
                Dim mExentoAcumulado As Double = 0
                Dim mColHEXtra As New CLS_TIEMPoEXTRA_COLLECTION
                Dim mHEX As CLS_TIEMPoEXTRA
                Dim mSemana As Integer
                Dim mHEXSem As CLS_TIEMPoEXTRA
                ' The merge by adjacent week is the same as in p_10_HORAS_EXTRAS_.
                For Each mHEX In mCONCEPTOSHrs
                    If mHEX.Semana <> mSemana Then
                        mHEXSem = New CLS_TIEMPoEXTRA
                        mHEXSem.ClaveConcepto = mHEX.Semana.ToString
                    Else
                        mHEXSem = mColHEXtra.Item(mHEX.Semana.ToString)
                    End If
                    With mHEXSem
                        .DescansoActuales += mHEX.DescansoActuales
                        .DescansoAnteriores += mHEX.DescansoAnteriores
                        .DescansoTotal += mHEX.DescansoTotal

                        .FestivoActual += mHEX.FestivoActual
                        .FestivoAnteriores += mHEX.FestivoAnteriores
                        .FestivoTotal += mHEX.FestivoTotal


                        .HorasExtraActuales += mHEX.HorasExtraActuales
                        .HorasExtraAnteriores += mHEX.HorasExtraAnteriores
                        .HorasExtraTotales += mHEX.HorasExtraTotales

                    End With
                    mHEXSem.ClavePeriodo = mHEX.ClavePeriodo
                    mHEXSem.Semana = mHEX.Semana
                    mColHEXtra.Add(mHEXSem)

                    mSemana = mHEX.Semana

                Next

                Dim mDoblesVeces As Double
                Dim mTriplesVeces As Double
                Dim mMAximoDobles As Integer
                Dim mHEXTriples As Double()
                Dim mHEXDobles As Double()
                Dim mHEXFestivos As Double()
                Dim mHEXDescanso As Double()

                ' The 9-hour split is the same, e.g. 10 hours give 9 doubles and 1 triple.
                For Each mHEX In mColHEXtra
                    mDoblesVeces = 1
                    mMAximoDobles = 9 * mDoblesVeces
                    mHEX.HorasExtraDobles += IIf(mHEX.HorasExtraActuales >= mMAximoDobles, mMAximoDobles, mHEX.HorasExtraActuales)
                    mHEX.HorasExtraTriples += IIf(mHEX.HorasExtraActuales >= mMAximoDobles, mHEX.HorasExtraActuales - mMAximoDobles, 0)

                    If Not mHEXSem.IsSemanaTrunca Then
                        'HRSEXTRA DOBLES
                        mHEXDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHEX.HorasExtraDobles, 0, mDoblesVeces, mExentoAcumulado)
                        ' Cap1, Total and Exento accumulate across weeks, and Gravado is
                        ' recomputed each week from the running sums.
                        mCONCEPTO = .Item(("10R"))
                        With mCONCEPTO
                            .Cap1 += mHEX.HorasExtraDobles
                            .Total += mHEXDobles(0)
                            .Exento += mHEXDobles(1)
                            .Gravado = .Total - .Exento

                        End With


                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.HorasExtraDobles > 0 Then mExentoAcumulado = mHEXDobles(3)
                        'HRS EXTRA TRIPLES
                        mHEXTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHEX.HorasExtraTriples)
                        ' Exento is reset to 0 each week, so Gravado equals the accumulated
                        ' triple-time Total.
                        mCONCEPTO = .Item(("11R"))
                        With mCONCEPTO
                            .Cap1 += mHEX.HorasExtraTriples
                            .Total += mHEXTriples(0)
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With


                        '1 no agregar al Acumulado exento
                        'HRS EXTR FESTIVOS
                        mHEXFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHEX.FestivoActual, 0, mDoblesVeces, mExentoAcumulado)
                        ' Holiday pay reads the running exempt total left by the doubles of the
                        ' same week, or by the previous week.
                        mCONCEPTO = .Item(("17R"))
                        With mCONCEPTO
                            .Cap1 += mHEX.FestivoActual
                            .Total += mHEXFestivos(0)
                            .Exento += mHEXFestivos(1)
                            .Gravado = .Total - .Exento

                        End With
                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.FestivoActual > 0 Then mExentoAcumulado = mHEXFestivos(3)

                        'HRS EXTRA DESCANSO
                        mHEXDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHEX.DescansoActuales, 0, mDoblesVeces, mExentoAcumulado)
                        ' Rest-day pay reads the running total as updated by doubles and holidays,
                        ' so it gets only what remains under the cap.
                        mCONCEPTO = .Item(("18R"))
                        With mCONCEPTO
                            .Cap1 += mHEX.DescansoActuales
                            .Total += mHEXDescanso(0)
                            .Exento += mHEXDescanso(1)
                            .Gravado = .Total - .Exento

                        End With
                        'DESPUES SE PASA EL ACUMULADO EXENTO
                        If mHEX.DescansoActuales > 0 Then mExentoAcumulado = mHEXDescanso(3)
                    End If

                Next

            End With

        Catch ex As Exception

            MessageBox.Show("p_10_R_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a four-slot array. Slot 0 is the pay, slot 2 repeats it as taxable, and slots 1 and
    ''' 3 stay 0. With Horas at 0 or below, every slot is 0. After an exception, the function ends
    ''' without a Return, so the result is Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim TOTALES(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    TOTALES(0) = .SueldoDiario / 8 * 3 * Horas
                    TOTALES(2) = TOTALES(0)

                    TOTALES(2) = TOTALES(0)

                End If
            End With


            Return TOTALES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns five slots: 0 total pay, 1 exempt, 2 taxable, 3 running exempt total after this
    ''' call, and 4 unused. MontoAnterior is not read. Example: SueldoDiario 400, minimum wage 200
    ''' and nExentos 1 give a cap of 1000. Then 9 hours give 900, split 450 exempt and 450 taxable,
    ''' with slot 3 = AcumEx + 450. With AcumEx 900, the sum 1350 exceeds the cap, so the exempt
    ''' part becomes 100, the taxable part 800, and slot 3 = 1000.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                                  ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        ' Indices 0 to 4 exist. With Horas at 0 or below, every slot is returned as 0.
        Dim TOTALES(4) As Double

        Try

            Dim mSueldoIMSS As Double
            Dim mTOPEEXENTO As Double
            Dim mPer As CLS_PERIODO = mPERIODO

            With mTRABAJADOR
                If Horas > 0 Then
                    ' The exempt cap is five times the minimum wage per exempt unit, as given by
                    ' nExentos.
                    mSueldoIMSS = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    mTOPEEXENTO = mSueldoIMSS * 5 * nExentos
                    ' Double pay is the daily wage divided by 8 hours, times 2, times the hours.
                    TOTALES(0) = .SueldoDiario / 8 * 2 * Horas
                    'SUELDO DIARIO MENOR O IGUAL AL MOVIMIENTO
                    If .SueldoDiario <= mSueldoIMSS Then
                        ' At or below the minimum wage the whole amount is exempt and slot 2 stays
                        ' 0, though the running-cap check below can still cut the exempt part.
                        TOTALES(1) = TOTALES(0)
                        TOTALES(3) = TOTALES(0)
                    ElseIf TOTALES(0) / 2 <= mTOPEEXENTO Then

                        '1? HORA EXTRA
                        TOTALES(1) = TOTALES(0) / 2
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) / 2

                        TOTALES(3) = TOTALES(0) / 2
                    Else
                        '1? HORA EXTRA
                        TOTALES(1) = mTOPEEXENTO
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) - mTOPEEXENTO

                        TOTALES(3) = mTOPEEXENTO
                    End If
                    'ACUMULADO EXENTO 
                    If AcumEx + TOTALES(3) > mTOPEEXENTO Then
                        ' Only what the running total leaves under the cap stays exempt, floored
                        ' at 0. For example, a cap of 1000 and AcumEx 1200 give 0 exempt and the
                        ' whole pay taxable. Slot 3 is then pinned at the cap.
                        TOTALES(1) = mTOPEEXENTO - AcumEx
                        If TOTALES(1) < 0 Then TOTALES(1) = 0
                        TOTALES(2) = TOTALES(0) - TOTALES(1)
                        TOTALES(3) = mTOPEEXENTO
                    Else
                        ' Index 3 is returned as AcumEx plus this call's exempt share, so callers
                        ' take it as the new running total.
                        TOTALES(3) = AcumEx + TOTALES(3)
                    End If

                End If
            End With

            Return TOTALES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same exempt rules and slot layout as SUB_HORAS_EXTRAS_DOBLES_P_, but the quantity
    ''' is whole days. MontoAnterior is not read.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim TOTALES(4) As Double

        Try
            Dim mSueldoIMSS As Double
            Dim mTOPEEXENTO As Double
            Dim mPer As CLS_PERIODO = mPERIODO
            With mTRABAJADOR
                If Dias > 0 Then

                    mSueldoIMSS = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    mTOPEEXENTO = mSueldoIMSS * 5 * nExentos
                    ' Pay is twice the daily wage per day, with no division by 8. For example, a
                    ' wage of 400 and 1 day give 800, of which half (400) is the exempt candidate.
                    TOTALES(0) = .SueldoDiario * 2 * Dias
                    'SUELDO DIARIO MENOR O IGUAL AL MOVIMIENTO
                    If .SueldoDiario <= mSueldoIMSS Then
                        TOTALES(1) = TOTALES(0)
                        TOTALES(3) = TOTALES(0)
                        'MENOR O IGUAL AL TOPE
                    ElseIf TOTALES(0) / 2 <= mTOPEEXENTO Then

                        '1? HORA EXTRA
                        TOTALES(1) = TOTALES(0) / 2
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) / 2

                        TOTALES(3) = TOTALES(0) / 2
                    Else
                        '1? HORA EXTRA
                        TOTALES(1) = mTOPEEXENTO
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) - mTOPEEXENTO

                        TOTALES(3) = mTOPEEXENTO
                    End If
                    'ACUMULADO EXENTO 
                    If AcumEx + TOTALES(3) > mTOPEEXENTO Then
                        ' Clamped as in the doubles helper: the exempt part can be no more than
                        ' the cap minus the running total, and no less than 0.
                        TOTALES(1) = mTOPEEXENTO - AcumEx
                        If TOTALES(1) < 0 Then TOTALES(1) = 0
                        TOTALES(2) = TOTALES(0) - TOTALES(1)
                        TOTALES(3) = mTOPEEXENTO
                    Else
                        TOTALES(3) = AcumEx + TOTALES(3)
                    End If
                End If
            End With
            Return TOTALES
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same rules and slots as SUB_DESCANSO_, except that the nExentos passed in is
    ''' replaced by the day count rounded up. The cap therefore grows with the number of holiday
    ''' days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                    ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim TOTALES(4) As Double

        Try

            Dim mSueldoIMSS As Double
            Dim mTOPEEXENTO As Double
            Dim mPer As CLS_PERIODO = mPERIODO
            With mTRABAJADOR
                If Dias > 0 Then
                    mSueldoIMSS = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    ' A fractional part rounds the days up: 1.5 becomes 2, 2 stays 2, and 0.25
                    ' becomes 1. With a minimum wage of 200 and 1.5 days, the cap is 200 * 5 * 2 =
                    ' 2000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    mTOPEEXENTO = mSueldoIMSS * 5 * nExentos
                    '100%
                    TOTALES(0) = .SueldoDiario * 2 * Dias
                    'SUELDO DIARIO MENOR IGUAL AL MOVIMIENTO
                    If .SueldoDiario <= mSueldoIMSS Then
                        TOTALES(1) = TOTALES(0)
                        TOTALES(3) = TOTALES(0)
                        'MENOR IGUAL AL TOPE
                    ElseIf TOTALES(0) / 2 <= mTOPEEXENTO Then

                        '1? HORA EXTRA
                        TOTALES(1) = TOTALES(0) / 2
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) / 2
                        'TOTAL EXENTO
                        TOTALES(3) = TOTALES(0) / 2
                    Else
                        ' Above the cap, exactly the cap is exempt and the rest of the pay is
                        ' taxable.
                        TOTALES(1) = mTOPEEXENTO
                        '2? HORA EXTRA
                        TOTALES(2) = TOTALES(0) - mTOPEEXENTO
                        'TOTAL EXENTO
                        TOTALES(3) = mTOPEEXENTO
                    End If
                    'ACUMULADO EXENTO 
                    If AcumEx + TOTALES(3) > mTOPEEXENTO Then
                        ' The running-total clamp is the same as in SUB_DESCANSO_, using the
                        ' day-based cap computed above.
                        TOTALES(1) = mTOPEEXENTO - AcumEx
                        If TOTALES(1) < 0 Then TOTALES(1) = 0
                        TOTALES(2) = TOTALES(0) - TOTALES(1)
                        TOTALES(3) = mTOPEEXENTO
                    Else
                        TOTALES(3) = AcumEx + TOTALES(3)
                    End If
                End If
            End With
            Return TOTALES

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 10A is captured, Cap1 is taken directly as the amount. Total is added to PGR1 whether
    ''' captured or not, so an uncaptured entry adds its entry value.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item(("10A")).Capturado Then
                    .Item(("10A")).Total = .Item(("10A")).Cap1

                End If
                '10A ya es gravado. Reportarlo en el PGR1 para su acumulacion
                .Item(("PGR1")).Total += .Item(("10A")).Total

                ' The whole 10A amount is taxable.
                .Item(("10A")).Exento = 0


                .Item(("10A")).Gravado = .Item(("10A")).Total - .Item(("10A")).Exento

            End With


        Catch ex As Exception

            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same as p_10A_HorasDobles for 10AR, but nothing is added to PGR1.
    ''' </summary>
    Function p_10A_R_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item(("10AR")).Capturado Then
                    .Item(("10AR")).Total = .Item(("10AR")).Cap1

                End If

                .Item(("10AR")).Exento = 0
                .Item(("10AR")).Gravado = .Item(("10AR")).Total - .Item(("10AR")).Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_10A_R_HorasDobles : " & ex.Message)
        End Try

    End Function

    'VALVOVIA CR 60 HORAS EXTRAS FIJAS
    Overridable Function p_10C_R_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only acts when 10CR is captured. Pay is Cap1 times one seventh of the daily wage, times
        ' 2. For example, Cap1 6 and wage 350 give 6 * 50 * 2 = 600. With a minimum wage of 200,
        ' the cap is 1000, so 300 is exempt and 300 taxable. If 10R, 17R and 18R already hold 800
        ' exempt, the exempt part drops to 200 and the taxable part rises to 400.
        Try
            Dim mPer = mPERIODO
            With mCONCEPTOS
                If .Item("10CR").Capturado Then
                    '100%
                    .Item(("10CR")).Total = .Item(("10CR")).Cap1 * (mTRABAJADOR.SueldoDiario / (7)) * 2
                    .Item(("10CR")).Exento = 0
                    ' Both are cleared first, so a zero Total leaves them at 0.
                    .Item(("10CR")).Gravado = 0

                    Dim SalarioMinimo As Double
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    Dim mTopeExentoTemp As Double
                    ' This cap is a single five-minimum-wage limit, not multiplied by any count of
                    ' weeks or days.
                    mTopeExentoTemp = (SalarioMinimo * 5)

                    If .Item(("10CR")).Total <> 0 Then
                        ' At or below the minimum wage the whole amount is exempt, and the check
                        ' against exempt amounts already used is not applied.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            .Item(("10CR")).Exento = .Item(("10CR")).Total
                            .Item(("10CR")).Gravado = 0

                        Else
                            If .Item(("10CR")).Total / 2 <= mTopeExentoTemp Then
                                .Item(("10CR")).Exento = .Item(("10CR")).Total / 2
                                .Item(("10CR")).Gravado = .Item(("10CR")).Total / 2
                            Else
                                .Item(("10CR")).Exento = mTopeExentoTemp
                                .Item(("10CR")).Gravado = .Item(("10CR")).Total - mTopeExentoTemp
                            End If
                            Dim ExentoAcum As Double
                            ' The exempt amounts that p_10_R_HORAS_EXTRAS_ already wrote count
                            ' against the same cap, so that routine must run first for this
                            ' reduction to apply.
                            ExentoAcum = .Item(("10R")).Exento + .Item(("17R")).Exento + .Item(("18R")).Exento
                            If ExentoAcum + .Item(("10CR")).Exento > mTopeExentoTemp Then
                                ' Max keeps the exempt part from going below 0 when the other
                                ' concepts already exceed the cap.
                                .Item(("10CR")).Exento = Max(0.0, mTopeExentoTemp - ExentoAcum)
                                .Item(("10CR")).Gravado = .Item(("10CR")).Total - .Item(("10CR")).Exento
                            End If
                        End If
                    End If

                End If


            End With
        Catch ex As Exception
            ' An error is shown and swallowed, and 10CR may keep the cleared or partly set values.
            MessageBox.Show("p_10C_R_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region
    ''' <summary>
    ''' A non-zero Cap1 sets Total to that many daily wages. With Cap1 at 0, Total keeps its entry
    ''' value. Cap2 is then added, so Cap1 3, wage 300 and Cap2 100 give 1000, which is also added
    ''' to PGR1.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item(("12")).Cap1 <> 0 Then
                        .Item(("12")).Total = .Item(("12")).Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                    .Item(("12")).Total += .Item(("12")).Cap2

                    '26 P_GR
                    .Item(("PGR1")).Total += .Item(("12")).Total

                    ' The advance is wholly taxable, so Gravado equals Total.
                    .Item(("12")).Exento = 0
                    .Item(("12")).Gravado = .Item(("12")).Total - .Item(("12")).Exento

                End With

            End With
        Catch ex As Exception

            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_12_ANTICIPO_SUELDO_ for 12R, without the PGR1 addition.
    ''' </summary>
    Function p_12_R_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item(("12R")).Cap1 <> 0 Then
                        .Item(("12R")).Total = .Item(("12R")).Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                    .Item(("12R")).Total += .Item(("12R")).Cap2
                    .Item(("12R")).Exento = 0
                    .Item(("12R")).Gravado = .Item(("12R")).Total - .Item(("12R")).Exento

                End With

            End With
        Catch ex As Exception

            MessageBox.Show("p_12_R_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as the salary advance: Cap1 daily wages replace Total when non-zero, Cap2 is
    ''' added, and the result is added to PGR1.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item(("13")).Cap1 <> 0 Then
                        .Item(("13")).Total = .Item(("13")).Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                    .Item(("13")).Total += .Item(("13")).Cap2

                    '26//33 P_GR
                    .Item(("PGR1")).Total += .Item(("13")).Total

                    ' Bonuses are wholly taxable here.
                    .Item(("13")).Exento = 0
                    .Item(("13")).Gravado = .Item(("13")).Total - .Item(("13")).Exento

                End With

            End With
        Catch ex As Exception

            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_13_GRATIFICACIONES_ for 13R, without adding to PGR1. With Cap1 at 0, Cap2 adds
    ''' onto the Total held on entry.
    ''' </summary>
    Function p_13_R_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item(("13R")).Cap1 <> 0 Then
                        .Item(("13R")).Total = .Item(("13R")).Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                    .Item(("13R")).Total += .Item(("13R")).Cap2

                    .Item(("13R")).Exento = 0
                    .Item(("13R")).Gravado = .Item(("13R")).Total - .Item(("13R")).Exento

                End With

            End With
        Catch ex As Exception

            MessageBox.Show("p_13_R_GRATIFICACIONES_ : " & ex.Message)
        End Try

    End Function

End Class
