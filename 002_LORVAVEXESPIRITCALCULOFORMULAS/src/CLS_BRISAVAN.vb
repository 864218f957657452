' Computes payroll perception concepts for one worker and one period. Each method reads captured
' values (Capturado, Cap1, Cap2, Cap3) from the concept collection and writes the concept's Total,
' Exento and Gravado back into it. The p_ methods add into the shared accumulator concept "PGR1",
' and p_10_HORAS_EXTRAS_ also adds into "EXEN", so running a method again in the same calculation
' adds its amounts a second time. The overtime method first sums the worker's overtime records
' into one aggregate. It then prices double hours, triple hours, holiday days and rest days
' through private helpers that each return a price, its exempt part and its taxed part, with the
' exempt cap built from the minimum wage. Errors are shown in a message box and are not rethrown.
Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO


#Region "Percepciones"

    ''' <summary>
    ''' Pays the base salary. When "01" was captured, a nonzero Cap1 is a count of days priced at
    ''' SueldoDiario, and a nonzero Cap2 is taken as the amount itself. When it was not captured,
    ''' the days come from "DVIG", and a movement inside the period splits them between the current
    ''' and the previous daily wage.
    ''' </summary>
    Public Overridable Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the innermost With applies to the .Item calls below; the worker and the period
            ' are always referenced by name.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            ' (Cap1 = 0) = False evaluates as Cap1 <> 0; this pattern is used
                            ' throughout the class.
                            If .Item("01").Cap1 = 0 = False Then
                                ' Overwrites the "DVIG" days with the captured count, so that day
                                ' figure matches the days paid here.
                                .Item("DVIG").Total = .Item("01").Cap1
                                ' Example: Cap1 of 15 days at SueldoDiario 300 gives 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 = 0 = False Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else 'Si no se capturó los dias, se toman en cuenta los dias que ya trae el trabajador
                            ' Copies the day count into Cap1, so Cap1 shows the days paid even
                            ' when nothing was captured.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' When MovimientoEnPeriodoActual is true, DiasMovimiento days are paid
                            ' at SueldoDiario and the remaining "DVIG" days at SalarioAnterior.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                Dim mTOTAL As Double
                                Dim mANTERIOR As Double
                                mTOTAL = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                ' Example: DVIG 15, DiasMovimiento 5, SueldoDiario 300 and
                                ' SalarioAnterior 250 give 300*5 + 250*(15-5) = 1500 + 2500 =
                                ' 4000.
                                mANTERIOR = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                                .Item("01").Total = mTOTAL + mANTERIOR
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                            End If
                        End If
                        ' Salary has no exempt part, so Gravado always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' Adds to the running "PGR1" total, so a second call in the same
                        ' calculation counts the salary twice.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' After the message the function returns Nothing, and any concept values written
            ' before the error stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount; for example, Cap1 5 with Cap2
    ''' 9 gives 5. If all three are zero, Total keeps the value it already held, and that value is
    ''' still added to "PGR1".
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 = 0 = False Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 = 0 = False Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 = 0 = False Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' "PGR1" receives the full Total, because the whole amount is taxed.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-nonzero rule as p_03_COMISIONES_ to concept "04", with no exempt
    ''' part.
    ''' </summary>
    Public Function p_04_BONO_COEJ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Cap1 = 0 = False Then
                    .Item("04").Total = .Item("04").Cap1
                ElseIf .Item("04").Cap2 = 0 = False Then
                    .Item("04").Total = .Item("04").Cap2
                ElseIf .Item("04").Cap3 = 0 = False Then
                    .Item("04").Total = .Item("04").Cap3
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays days pending from before this period. A captured nonzero Cap1 on "DPEND" is used
    ''' directly. Otherwise the days are derived only for a worker with no perceptions last period
    ''' whose last movement, of type "A" or "R", fell inside the previous period.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 = 0 = False Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' The same day count is stored in "DPEND", in "05" Cap1, and priced at
                        ' SueldoDiario into "05" Total.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' When none of these conditions hold, "DPEND" and "05" keep whatever values
                    ' they already had.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts days from the movement date up to the period start. For
                            ' example, a movement on the 10th with a period starting on the 16th
                            ' gives 6 days, the 10th through the 15th.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' This addition runs whether or not "05" was computed above, so any Total already
                ' held in "05" is counted as well.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Dias Trabajados"
    ''' <summary>
    ''' Prices overtime hours, holiday days and rest days from the worker's overtime records. It
    ''' returns Nothing without touching any concept when the record collection is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If (mCONCEPTOSHrs Is Nothing) Then Return Nothing
        Try
            With mCONCEPTOS

                ' Only these three totals are reset. "17", "18", "EX17", "EX18", the Exento fields
                ' and the Cap1 counters of "10", "17" and "18" are added to, so they keep and
                ' extend any earlier values.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                ' Collapses every record into one aggregate. Hour and day counters are summed,
                ' ClavePeriodo and Semana end with the last record's values, and Total serves as a
                ' counter of week changes.
                Dim mTIEMPOEXTRA As New CLS_TIEMPoEXTRA
                For Each mTiempo As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With mTiempo
                        mTIEMPOEXTRA.DescansoActuales += .DescansoActuales
                        mTIEMPOEXTRA.DescansoAnteriores += .DescansoAnteriores
                        mTIEMPOEXTRA.DescansoTotal += .DescansoTotal
                        mTIEMPOEXTRA.FestivoActual += .FestivoActual
                        mTIEMPOEXTRA.FestivoAnteriores += .FestivoAnteriores
                        mTIEMPOEXTRA.FestivoTotal += .FestivoTotal
                        mTIEMPOEXTRA.HorasExtraActuales += .HorasExtraActuales
                        mTIEMPOEXTRA.HorasExtraAnteriores += .HorasExtraAnteriores
                        mTIEMPOEXTRA.HorasExtraTotales += .HorasExtraTotales
                        mTIEMPOEXTRA.ClavePeriodo = .ClavePeriodo
                        ' Adds one each time a record's Semana differs from the Semana held from
                        ' the previous record. Records for weeks 10, 10, 11 add one at 11, plus
                        ' one at the first record if its week differs from the aggregate's
                        ' starting Semana.
                        mTIEMPOEXTRA.Total += IIf(mTIEMPOEXTRA.Semana <> .Semana, 1, 0)
                        mTIEMPOEXTRA.Semana = .Semana
                    End With
                Next

                Dim mHrsEx(), mFestivo(), mDescanso(), mMontos() As Double
                Dim mIndexHrsEX, mIndexFest, mIndexDesc As Double
                Dim mIndexHrsEXANT, mIndexFestANT, mIndexDescANT As Double

                Dim mSalMinExe, mMontoAnt As Double
                Dim mMin As Double = 0
                Dim mExentos As Double
                ' 18 is the hour threshold: hours up to it are priced as double hours, and hours
                ' beyond it as triple hours.
                Dim nExentos As Integer = 18

                ' More than one counted week change gives an exempt-cap factor of 2, otherwise 1.
                ' Total is then cleared, because it served only as a counter.
                mExentos = IIf(mTIEMPOEXTRA.Total > 1, 2, 1)
                mTIEMPOEXTRA.Total = 0

                ' IsSemanaTrunca is read from the aggregate. The full-week path prices the current
                ' counters (Actuales), and the truncated path prices the previous ones
                ' (Anteriores).
                If mTIEMPOEXTRA.IsSemanaTrunca = False Then

                    '//Horas extra semanas completas
                    If mTIEMPOEXTRA.HorasExtraActuales > nExentos Then

                        ' Example: 22 current hours gives 18 double hours here and 22 - 18 = 4
                        ' triple hours below.
                        mIndexHrsEX = nExentos '//Horas a exentar
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEX, 0, mExentos)
                        With .Item("10")
                            .Cap1 += mIndexHrsEX
                            .Total += mHrsEx(0)
                        End With
                        .Item("EX10").Total += mHrsEx(1)
                        ' Only the taxed part of the double-hour price goes into "PGR1"; the
                        ' exempt part goes to "EX10" and, at the end, into "EXEN".
                        .Item("PGR1").Total += mHrsEx(2)

                        .Item("10").Exento += mHrsEx(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        'Nivel 2, Horas extra triples
                        mIndexHrsEX = mTIEMPOEXTRA.HorasExtraActuales - nExentos
                        ' A nonzero captured Cap1 on "11" replaces the computed surplus hour
                        ' count.
                        If .Item("11").Cap1 = 0 = False Then mIndexHrsEX = .Item("11").Cap1
                        mMontos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mIndexHrsEX)
                        With .Item("11")
                            .Cap1 = mIndexHrsEX
                            .Total += mMontos(0)
                        End With
                        ' Triple hours have no exempt part, so their whole price goes to "PGR1".
                        .Item("PGR1").Total += mMontos(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' At or under 18 hours, all current hours are priced as double hours.
                        mIndexHrsEX = mTIEMPOEXTRA.HorasExtraActuales
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEX, 0, mExentos)
                        With .Item("10")
                            .Cap1 += mIndexHrsEX
                            .Total += mHrsEx(0)
                        End With
                        .Item("EX10").Total += mHrsEx(1)
                        .Item("PGR1").Total += mHrsEx(2)

                        .Item("10").Exento += mHrsEx(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        'Nivel 2, Horas extra triples
                        If .Item("11").Cap1 = 0 = False Then
                            mIndexHrsEX = .Item("11").Cap1
                            mMontos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mIndexHrsEX)
                            With .Item("11")
                                .Cap1 = mIndexHrsEX
                                .Total += mMontos(0)
                            End With
                            .Item("PGR1").Total += mMontos(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    '//Festivo
                    mIndexFest = mTIEMPOEXTRA.FestivoActual
                    ' Holiday days are priced by SUB_FESTIVO_, which sizes its own exempt cap from
                    ' the number of days; mHrsEx must already hold a result here.
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mIndexFest, mHrsEx(1), mExentos)
                    With .Item("17")
                        .Cap1 += mIndexFest
                        .Total += mFestivo(0)
                    End With
                    .Item("EX17").Total += mFestivo(1)
                    .Item("PGR1").Total += mFestivo(2)

                    .Item("17").Exento += mFestivo(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    '//Descanso
                    mIndexDesc = mTIEMPOEXTRA.DescansoActuales
                    ' Rest days are priced at twice the daily wage per day by SUB_DESCANSO_, using
                    ' the same weekly cap factor as the double hours.
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mIndexDesc, mHrsEx(1) + mFestivo(1), mExentos)
                    With .Item("18")
                        .Cap1 += mIndexDesc
                        .Total += mDescanso(0)
                    End With
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)

                    .Item("18").Exento += mDescanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    '//Horas extra semana trunca
                    If mTIEMPOEXTRA.HorasExtraAnteriores > nExentos Then
                        mIndexHrsEXANT = nExentos
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEXANT, 0, mExentos)
                        mMontoAnt = mHrsEx(0)
                        mMin = mHrsEx(1)
                        mSalMinExe = mHrsEx(2)
                        ' The result of this second call is the one posted to "10", "EX10" and
                        ' "PGR1" below.
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEXANT, mMin, mExentos)
                        With .Item("10")
                            .Cap1 += mIndexHrsEXANT
                            .Total += mHrsEx(0)
                        End With
                        .Item("EX10").Total += mHrsEx(1)
                        .Item("PGR1").Total += mHrsEx(2)

                        .Item("10").Exento += mHrsEx(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' Here the surplus is always priced as triple hours; unlike the full-week
                        ' path, a captured "11" Cap1 does not override it.
                        mIndexHrsEXANT = mTIEMPOEXTRA.HorasExtraAnteriores - nExentos
                        mMontos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mIndexHrsEXANT)
                        mMontoAnt = mMontos(0)
                        mMin = mMontos(1)
                        mSalMinExe = mMontos(2)
                        With .Item("11")
                            .Cap1 = mIndexHrsEXANT
                            .Total += mMontos(0)
                        End With
                        .Item("PGR1").Total += mMontos(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' In this branch no triple hours are priced, even when "11" has a captured
                        ' Cap1.
                        mIndexHrsEXANT = mTIEMPOEXTRA.HorasExtraAnteriores
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEXANT, 0, mExentos)
                        mMontoAnt = mHrsEx(0)
                        mMin = mHrsEx(1)
                        mSalMinExe = mHrsEx(2)
                        mHrsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIndexHrsEXANT, mMin, mExentos)
                        With .Item("10")
                            .Cap1 += mIndexHrsEXANT
                            .Total += mHrsEx(0)
                        End With
                        .Item("EX10").Total += mHrsEx(1)
                        .Item("PGR1").Total += mHrsEx(2)

                        .Item("10").Exento += mHrsEx(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                    ''Festivo trunca
                    mIndexFestANT = mTIEMPOEXTRA.FestivoAnteriores
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mIndexFestANT, mHrsEx(1), mExentos)
                    mMontoAnt = mFestivo(0)
                    mMin = mFestivo(1)
                    mSalMinExe = mFestivo(2)
                    ' As with the hours, the result of the second holiday call is the one posted
                    ' to "17", "EX17" and "PGR1".
                    mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mIndexFestANT, mMontoAnt, mExentos)
                    With .Item("17")
                        .Cap1 += mIndexFestANT
                        .Total += mFestivo(0)
                    End With
                    .Item("EX17").Total += mFestivo(1)
                    .Item("PGR1").Total += mFestivo(2)

                    .Item("17").Exento += mFestivo(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ''Descanso trunca
                    mIndexDescANT = mTIEMPOEXTRA.DescansoAnteriores
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mIndexDescANT, mHrsEx(1) + mFestivo(1), mExentos)
                    mMontoAnt = mDescanso(0)
                    mMin = mDescanso(1)
                    mSalMinExe = mDescanso(2)
                    ' The result of the second rest-day call is the one posted to "18", "EX18" and
                    ' "PGR1".
                    mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mIndexDescANT, mMontoAnt, mExentos)
                    With .Item("18")
                        .Cap1 += mIndexDescANT
                        .Total += mDescanso(0)
                    End With
                    .Item("EX18").Total += mDescanso(1)
                    .Item("PGR1").Total += mDescanso(2)

                    .Item("18").Exento += mDescanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                End If
                ' "EXEN" receives the running EX10, EX17 and EX18 totals. Because EX17 and EX18
                ' are not reset in this method, any earlier amounts in them are carried in too.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 per hour times 3; a daily wage of 400 and 4 hours
    ''' give 400/8*3*4 = 600. The taxed part equals the price and the exempt part stays 0; with zero
    ''' or negative hours the whole array stays zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Dim Montos(3) creates four elements, indexes 0 to 3. Callers read index 0 as the price,
        ' 1 as the exempt part and 2 as the taxed part.
        Dim Montos(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Montos(0) = .SueldoDiario / 8 * 3 * Horas
                    Montos(2) = Montos(0)
                    Montos(2) = Montos(0)
                End If
            End With
            Return (Montos)
        Catch ex As Exception
            ' After the message the function returns Nothing, so a caller that indexes the result
            ' fails inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 per hour times 2, then splits the price into exempt
    ''' and taxed parts against a cap of five minimum wages per cap factor. The array is all zero
    ''' when Horas is zero or negative.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Int32) As Double()
        Dim Montos(3), mSalMinExe, mMin As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        mSalMinExe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: a minimum wage of 200 with a factor of 1 gives a cap of 200*5*1
                        ' = 1000; with a factor of 2 it gives 2000.
                        mMin = mSalMinExe * 5 * nExentos
                        Montos(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below the minimum wage, the whole price is exempt and the taxed
                        ' part stays 0.
                        If mTRABAJADOR.SueldoDiario <= mSalMinExe Then
                            Montos(1) = Montos(0)
                        ElseIf Montos(0) / 2 <= mMin Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = mMin
                            Montos(2) = Montos(0) - mMin
                        End If
                    End If
                End With
            End With
            Return (Montos)
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same three-way split as SUB_HORAS_EXTRAS_DOBLES_P_ but prices whole days; two days
    ''' at a wage of 400 give 400*2*2 = 1600.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Montos(3), mSalMinExe, mMin As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        mSalMinExe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mMin = mSalMinExe * 5 * nExentos
                        Montos(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mSalMinExe Then
                            Montos(1) = Montos(0)
                        ElseIf Montos(0) / 2 <= mMin Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = mMin
                            Montos(2) = Montos(0) - mMin
                        End If
                    End If
                End With
            End With
            Return (Montos)
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at double the daily rate. It uses SalarioAnterior instead of
    ''' SueldoDiario when the worker had a movement this period and the first holiday found in the
    ''' cut range falls on or before FechaModificacion.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Montos(3), mSalMinExe, mMin, mPercDia As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mFecha As DateTime
                    Dim mDatos() As DataRow
                    Dim mCriterio As String

                    If Dias > 0 Then
                        mSalMinExe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Replaces the passed-in cap factor with the day count rounded up: 2.5
                        ' days gives 3, and 2 days gives 2.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                        ' Example: a minimum wage of 200 and 3 rounded days give a cap of 200*5*3
                        ' = 3000.
                        mMin = mSalMinExe * 5 * nExentos

                        mPercDia = mTRABAJADOR.SueldoDiario
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            If gdtFESTIVOS IsNot Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                                ' When both cuts fall in one month, matches the days between them.
                                ' Otherwise matches holidays from the start cut day to the end of its month,
                                ' or from the start of the end cut's month up to the end cut day.
                                If mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month Then
                                    mCriterio = "mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & " AND dia <= " & mPERIODO.FechaCorteFinal.Day
                                Else
                                    mCriterio = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                                End If
                                ' gdtFESTIVOS.Select filters on its mes and dia columns using the
                                ' criterion built above.
                                mDatos = gdtFESTIVOS.Select(mCriterio)
                                If mDatos.Length > 0 Then
                                    ' Only the first matching holiday is checked. The year comes
                                    ' from the cut date whose month matches the holiday.
                                    Dim mMes As Integer = CInt(mDatos(0)("mes"))
                                    mFecha = New DateTime(If(mMes = mPERIODO.FechaCorteInicial.Month, mPERIODO.FechaCorteInicial.Year, mPERIODO.FechaCorteFinal.Year), mMes, CInt(mDatos(0)("dia")))
                                    ' A holiday dated on or before FechaModificacion is paid at
                                    ' SalarioAnterior.
                                    If mFecha <= mTRABAJADOR.FechaModificacion Then
                                        mPercDia = mTRABAJADOR.SalarioAnterior
                                    End If
                                End If
                            End If

                        End If
                        ' Example: a SalarioAnterior of 300 and 1.5 days give 300*2*1.5 = 900.
                        Montos(0) = mPercDia * 2 * Dias

                        ' The full-exemption test compares SueldoDiario, not the rate chosen
                        ' above, against the minimum wage.
                        If mTRABAJADOR.SueldoDiario <= mSalMinExe Then
                            Montos(1) = Montos(0)
                        ElseIf Montos(0) / 2 <= mMin Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2
                        Else
                            Montos(1) = mMin
                            Montos(2) = Montos(0) - mMin
                        End If
                    End If
                End With
            End With
            Return (Montos)
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept "12" as a captured nonzero Cap1 times gPARAMS02.CuartosExtras; for example, 3
    ''' times a rate of 150 gives 450. When "12" is not captured or Cap1 is zero, the existing Total
    ''' is kept and still added to "PGR1".
    ''' </summary>
    Public Function p_12_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    'solo sumamos los cuartos extras
                    If Not .Item("12").Cap1 = 0 Then
                        .Item("12").Total = .Item("12").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero rule of p_03_COMISIONES_ to concept "12", which is also the
    ''' concept that p_12_CUARTOS_EXTRAS_ writes.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 = 0 = False Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 = 0 = False Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 = 0 = False Then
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

#Region "Percepciones - Sueldos"

    ''' <summary>
    ''' Applies the same first-nonzero rule of Cap1, Cap2 and Cap3 to concept "13", with no exempt
    ''' part.
    ''' </summary>
    Public Function p_13_INCENTIVOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 = 0 = False Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 = 0 = False Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 = 0 = False Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_INCENTIVOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule to concept "14"; the whole amount is taxed and added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 = 0 = False Then
                    .Item("14").Total = .Item("14").Cap1
                ElseIf .Item("14").Cap2 = 0 = False Then
                    .Item("14").Total = .Item("14").Cap2
                ElseIf .Item("14").Cap3 = 0 = False Then
                    .Item("14").Total = .Item("14").Cap3
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
