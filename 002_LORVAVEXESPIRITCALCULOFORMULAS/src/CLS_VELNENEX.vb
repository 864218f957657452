' Computes payroll concept amounts for one worker and one period. Each public method fills the
' Total, Exento and Gravado of one concept, keyed by a code such as "01", "03" or "10", inside the
' shared CLS_COLLECTION_CONCEPTOS. Every method except p_02P_PermisoPaternidad adds into the
' "PGR1" accumulator. Captured values in Cap1, Cap2 or Cap3 take precedence over calculated ones,
' and the calculated paths read other concepts ("DVIG", "DPXP", "DPEND") and worker fields such as
' SueldoDiario, so those must be filled before these methods run. p_10_HORAS_EXTRAS_ sums the
' time-extra records and hands hours and days to private helpers that return total, exempt and
' taxable amounts, with the exempt part capped against the minimum wage. PGR1, EXEN and several
' Exento fields grow with +=, so a second call on the same collection adds again, and every method
' reports its exceptions in a MessageBox instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.TLB

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

#Region "IMPLEMENTACION DE LA CLASE CLS_VELNENEX"

    ''' <summary>
    ''' Sets the base salary concept "01". When Capturado is true, a nonzero Cap1 is read as days
    ''' and a nonzero Cap2 as a ready amount, with Cap1 winning; with neither, Total is 0. When not
    ''' captured, the days come from "DVIG", which has to be filled first. Like the other public
    ''' functions here, it declares no return type and returns Nothing, so its whole effect is on
    ''' the collection.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'CAPTUTADO EN DIAS O DE CALCULO
                    If .Item("01").Capturado = True Then
                        ' Captured days also overwrite "DVIG".Total, so any concept read after
                        ' this one sees the captured days instead of the calculated ones.
                        If .Item("01").Cap1 <> 0 Then 'Se captura en dias
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            If .Item("01").Cap2 <> 0 Then 'Se captura el monto
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        End If
                    Else 'Calculado, por defecto son los dias vigentes total
                        ' The valid days are copied into Cap1 so that the concept records the days
                        ' it was paid on.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        'MULTIPLICAR SUELDO POR LOS DIAS + SUPLEMENTO POR DIAS ANTERIORES
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) = True Then
                            ' A movement inside the period splits the days: DiasMovimiento are
                            ' paid at the current SueldoDiario and the rest of DVIG at
                            ' SalarioAnterior. For example, DVIG 7, DiasMovimiento 4, SueldoDiario
                            ' 300 and SalarioAnterior 250 give 4 × 300 + 3 × 250 = 1950.
                            Dim monto As Double
                            Dim monto2 As Double
                            monto = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                            monto2 = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                            .Item("01").Total = monto + monto2
                        Else
                            ' Without a movement, every valid day is paid at the current rate,
                            ' e.g. 7 × 300 = 2100.
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("DVIG").Total)
                        End If

                    End If
                    'Asignacion exento gravado
                    .Item("01").Exento = 0
                    ' Exento is forced to 0, so the whole salary is taxable.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 receives the full Total, so calling this method twice on one collection
                    ' counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02P". A captured Cap1 is taken as the amount itself. The calculated path
    ''' takes days from "DPXP" and multiplies them by SueldoDiario, e.g. 5 × 300 = 1500. The result
    ''' is not added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    'Guardar DPXP en cap1 del concepto 02P
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' The DPXP days are stored in Cap1 before the multiplication, so the days used
                    ' stay visible on the concept.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                ''EXENTO - GRAVADO
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "03" from the first nonzero of Cap1, Cap2 and Cap3, checked in that order,
    ''' without looking at Capturado. If all three are 0, Total keeps its value on entry and that
    ''' value is still added to PGR1. p_03_COMISIONES_ runs the same steps on the same code.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then 'De chequecito
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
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
    ''' Applies the same Cap1, Cap2, Cap3 precedence as p_03_BONIFICACION_ANUAL_ to the same concept
    ''' "03", so calling both adds "03" to PGR1 twice.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then 'De chequecito
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04" is a captured count times the global rate gPARAMS02.CuartosExtras; e.g. Cap1 3
    ''' and a rate of 50 give 150.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                ' When the concept is not captured or Cap1 is 0, Total keeps its entry value but
                ' is still added here.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04A" takes Cap1 as its amount whenever Capturado is true, even when Cap1 is 0,
    ''' which clears the total; otherwise the entry value is kept.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays pending days through two concepts: "DPEND" holds the day count, and "05" holds the days
    ''' in Cap1 and days × SueldoDiario in Total. Captured days win. Otherwise days are derived only
    ''' for a worker with no perception in the previous period whose last movement is "A" or "R" and
    ''' falls inside that previous period.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' VB's And and Or do not short-circuit, so every part of this condition is
                    ' evaluated even after one part is false.
                    If ((mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the last movement
                            ' to the start of the current period; a movement on the 10th and a
                            ' period starting on the 16th give 6 days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' "05" is added to PGR1 on every path, including when no branch set it, in which
                ' case its entry value is used.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes overtime pay. Hours go to the double ("10") and triple ("11") concepts, holidays to
    ''' "17" and rest days to "18"; EX10, EX17 and EX18 hold the exempt parts. The records are first
    ''' summed into one object. A full week then uses the current-week fields and a truncated week
    ''' the previous-week fields. Only slot 2 (taxable) of each helper result is added to PGR1,
    ''' never the total. The method is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cap As Double
        Dim montoTFe10 As Double
        Dim e10 As Double
        Dim g10 As Double

        Dim e11 As Double
        Dim t11 As Double
        Dim g11 As Double

        Dim e17 As Double
        Dim g17 As Double

        Dim e18 As Double
        Dim g18 As Double

        Dim montoTFe17 As Double
        Dim montoTFe18 As Double

        Dim arQuercus10() As Double
        Dim arQuercus11() As Double
        Dim arQuercus17() As Double
        Dim arQuercus18() As Double

        ' A missing collection ends the method before anything is reset, so the concepts keep
        ' their previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS

                '..Horas Normales 
                .Item("10").Cap1 = 0
                ' Concepts 10, EX10 and 11 are zeroed here. 17, 18, EX17, EX18 and the Exento of
                ' 10, 17 and 18 are not, so the += below adds to whatever they hold on entry.
                .Item("10").Total = 0
                .Item("EX10").Total = 0

                '..Horas Extras Triples
                .Item("11").Cap1 = 0
                .Item("11").Total = 0

                'Descanos y festivos pasado
                .Item("BIMS").Total = 0
                ' mTMP_01 starts as a fresh record and serves as the running sum of every
                ' time-extra record of the worker.
                Dim mTMP_01 As New CLS_TIEMPoEXTRA
                Dim mTMP_02 As CLS_TIEMPoEXTRA

                For Each mTMP_02 In mCONCEPTOSHrs
                    With mTMP_02
                        With mTMP_01
                            .DescansoActuales = .DescansoActuales + mTMP_02.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + mTMP_02.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + mTMP_02.DescansoTotal

                            .FestivoActual = .FestivoActual + mTMP_02.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + mTMP_02.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + mTMP_02.FestivoTotal

                            .HorasExtraActuales = .HorasExtraActuales + mTMP_02.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + mTMP_02.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + mTMP_02.HorasExtraTotales
                            ' Total counts the records whose Semana differs from the one held just
                            ' before them, starting from the Semana of the fresh sum object.
                            ' ClavePeriodo and Semana end up as those of the last record.
                            .ClavePeriodo = mTMP_02.ClavePeriodo
                            .Total = .Total + IIf(.Semana <> mTMP_02.Semana, 1, 0)
                            .Semana = mTMP_02.Semana
                        End With
                    End With

                Next


                Dim NOU_Fe10 As Double
                Dim P_NOC_05_01 As Double
                Dim Q_EXT_DBLsEXEN As Integer


                NOU_Fe10 = 0
                ' 18 is the number of hours paid as doubles; hours beyond it go to the triple
                ' concept.
                Q_EXT_DBLsEXEN = 18
                ' P_NOC_05_01 is 2 when the loop saw a change of week and 1 otherwise. It reaches
                ' the helpers as nExentos and multiplies their exempt cap.
                P_NOC_05_01 = IIf(mTMP_01.Total > 0, 2, 1)

                ' Total only served as the week-change counter, so it is cleared once P_NOC_05_01
                ' has been taken from it.
                mTMP_01.Total = 0

                ' A full week pays HorasExtraActuales, FestivoActual and DescansoActuales; the
                ' truncated branch pays the matching Anteriores fields.
                If mTMP_01.IsSemanaTrunca = False Then
                    '..................Semana completa.................
                    If mTMP_01.HorasExtraActuales > Q_EXT_DBLsEXEN Then


                        ' Above 18 hours, exactly 18 go to doubles and the rest to triples; 22
                        ' hours give 18 doubles and 4 triples.
                        cap = Q_EXT_DBLsEXEN
                        ' Result slots are (0) total, (1) exempt and (2) taxable. The total goes
                        ' to concept 10, the exempt part to EX10 and to the Exento of 10, and only
                        ' the taxable part to PGR1.
                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, 0, P_NOC_05_01)
                        .Item("10").Cap1 += cap
                        .Item("10").Total += arQuercus10(0)
                        .Item("EX10").Total += arQuercus10(1)
                        .Item("PGR1").Total += arQuercus10(2)



                        .Item("10").Exento += arQuercus10(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        '*******************************3.2 SUB_HORAS_EXTRAS_TRIPLES*******************************
                        cap = mTMP_01.HorasExtraActuales - Q_EXT_DBLsEXEN
                        ' A nonzero Cap1 already on concept 11 replaces the computed triple hours.
                        If .Item("11").Cap1 <> 0 Then cap = .Item("11").Cap1

                        ' Triple hours are wholly taxable, so the Exento of 11 is 0. With
                        ' SueldoDiario 400 and 4 hours, 400 / 8 × 3 × 4 = 600.
                        arQuercus11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cap)
                        .Item("11").Cap1 += cap
                        .Item("11").Total += arQuercus11(0)
                        .Item("PGR1").Total += arQuercus11(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else

                        '*******************************3.1 SUB_HORAS_EXTRAS_DOBLES_P*******************************

                        cap = mTMP_01.HorasExtraActuales

                        ' With 18 hours or fewer, every current hour is a double, and triples are
                        ' paid only from a nonzero Cap1 on concept 11.
                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, 0, P_NOC_05_01)
                        .Item("10").Cap1 += cap
                        .Item("10").Total += arQuercus10(0)
                        .Item("EX10").Total += arQuercus10(1)
                        .Item("PGR1").Total += arQuercus10(2)

                        .Item("10").Exento += arQuercus10(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '*******************************3.2 SUB_HORAS_EXTRAS_TRIPLES*******************************


                        If .Item("11").Cap1 <> 0 Then
                            cap = .Item("11").Cap1
                            arQuercus11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cap)
                            .Item("11").Cap1 += cap
                            .Item("11").Total += arQuercus11(0)
                            .Item("PGR1").Total += arQuercus11(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If


                    '*******************************FESTIVO*******************************'
                    If .Item("17").Cap2 <> 0 Then
                        cap = mTMP_01.FestivoActual
                        arQuercus17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1), P_NOC_05_01)
                        ' A nonzero Cap2 replaces the holiday amount, yet the exempt part is still
                        ' computed from the holiday days and added to EX17 and to the Exento.
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += arQuercus17(1)
                        .Item("PGR1").Total += arQuercus17(2)
                        .Item("17").Exento += arQuercus17(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        cap = mTMP_01.FestivoActual
                        ' arQuercus10 is assigned by whichever overtime branch ran above, so its
                        ' exempt slot can be passed here; SUB_FESTIVO_ recomputes nExentos from
                        ' the days.
                        arQuercus17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1), P_NOC_05_01)
                        .Item("17").Cap1 += cap
                        .Item("17").Total += arQuercus17(0)
                        .Item("EX17").Total += arQuercus17(1)
                        .Item("PGR1").Total += arQuercus17(2)
                        .Item("17").Exento += arQuercus17(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                    '*******************************DESCANSO*******************************'
                    cap = mTMP_01.DescansoActuales
                    ' Rest days must follow the holiday step because arQuercus17 feeds this call.
                    arQuercus18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1) + arQuercus17(1), P_NOC_05_01)
                    .Item("18").Cap1 += cap
                    .Item("18").Total += arQuercus18(0)
                    .Item("EX18").Total += arQuercus18(1)
                    .Item("PGR1").Total += arQuercus18(2)
                    .Item("18").Exento += arQuercus18(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    '---------------------------------------------------------------------- 
                Else
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' Semana trunca
                    If mTMP_01.HorasExtraAnteriores > Q_EXT_DBLsEXEN Then

                        ' The truncated week mirrors the full-week split but works on
                        ' HorasExtraAnteriores.
                        cap = Q_EXT_DBLsEXEN
                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, 0, P_NOC_05_01)


                        ' The first call's total, exempt and taxable parts are kept in montoTFe10,
                        ' e10 and g10. e10 is then passed as MontoAnterior to a second call, and
                        ' only that second result is posted.
                        montoTFe10 = arQuercus10(0)
                        e10 = arQuercus10(1)
                        g10 = arQuercus10(2)

                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, e10, P_NOC_05_01)

                        .Item("10").Cap1 += cap
                        .Item("10").Total += arQuercus10(0)
                        .Item("EX10").Total += arQuercus10(1)
                        .Item("PGR1").Total += arQuercus10(2)

                        ' Previous-week hours above 18 become triples; e.g. 20 such hours give 2.
                        cap = mTMP_01.HorasExtraAnteriores - Q_EXT_DBLsEXEN                  '2.2 HORAS_10_ANTERIOR_(POST AL 5)

                        ' t11, e11 and g11 keep the three parts; only t11 is posted, to concept
                        ' 11, and nothing is added to PGR1 on this path.
                        arQuercus11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cap)
                        t11 = arQuercus11(0)    '2.2MONTO_HE_TRIPLES_anterior
                        e11 = arQuercus11(1)
                        g11 = arQuercus11(2)
                        .Item("11").Cap1 += cap
                        .Item("11").Total += t11
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else                                                                '6 HORAS_10_ANTERIOR_(POST)
                        cap = mTMP_01.HorasExtraAnteriores
                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, 0, P_NOC_05_01)

                        montoTFe10 = arQuercus10(0) '/'2.1MONTO_HE_DOBLES_anterior
                        e10 = arQuercus10(1) '   /'2.1EXENTO_HE_DOBLES_anterior
                        g10 = arQuercus10(2) '/'2.1GRAVADO_HE_DOBLES_anterior
                        arQuercus10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cap, e10, P_NOC_05_01)
                        .Item("10").Cap1 += cap
                        .Item("10").Total += arQuercus10(0)
                        .Item("EX10").Total += arQuercus10(1)
                        .Item("PGR1").Total += arQuercus10(2)
                    End If
                    ' This step follows both truncated sub-branches, so the exempt part of concept
                    ' 10 is added once, whichever branch ran.
                    .Item("10").Exento += arQuercus10(1)
                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    '..FERIADOS PAGADOS................
                    If .Item("17").Cap2 <> 0 Then
                        cap = mTMP_01.FestivoAnteriores
                        arQuercus17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1), P_NOC_05_01)
                        ' With a captured Cap2, Total takes that amount and the exempt part goes
                        ' to EX17, but nothing is added to PGR1 on this path.
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += arQuercus17(1)
                    Else
                        cap = mTMP_01.FestivoAnteriores
                        arQuercus17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1), P_NOC_05_01)

                        ' montoTFe17, e17 and g17 keep the first holiday result; the second call
                        ' receives montoTFe17 as MontoAnterior, and its result is what gets
                        ' posted.
                        montoTFe17 = arQuercus17(0)
                        e17 = arQuercus17(1)
                        g17 = arQuercus17(2)
                        arQuercus17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cap, montoTFe17, P_NOC_05_01)
                        .Item("17").Cap1 += cap
                        .Item("17").Total += arQuercus17(0)
                        .Item("EX17").Total += arQuercus17(1)
                        .Item("PGR1").Total += arQuercus17(2)
                    End If
                    .Item("17").Exento += arQuercus17(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ' Previous-week rest days use the same two-call pattern, with the first total
                    ' passed as MontoAnterior to the second call.
                    cap = mTMP_01.DescansoAnteriores
                    arQuercus18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cap, arQuercus10(1) + arQuercus17(1), P_NOC_05_01)

                    montoTFe18 = arQuercus18(0)
                    e18 = arQuercus18(1)
                    g18 = arQuercus18(2)

                    arQuercus18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cap, montoTFe18, P_NOC_05_01)
                    .Item("18").Cap1 += cap
                    .Item("18").Total += arQuercus18(0)
                    .Item("EX18").Total += arQuercus18(1)
                    .Item("PGR1").Total += arQuercus18(2)
                    .Item("18").Exento += arQuercus18(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End If
                ' EXEN collects the EX10, EX17 and EX18 totals. EX17 and EX18 were not cleared in
                ' this method, so amounts they held on entry are included.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours as SueldoDiario / 8 × 3 × Horas and puts the amount in slots 0 and 2,
    ''' leaving the exempt slot at 0. Horas of 0 or less return an all-zero array. On an exception,
    ''' the function returns Nothing after the message, so the caller's indexing fails and its own
    ''' handler reports it.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'ARREGLO DE SALIDA
        '                (0)MONTOTRI(sin exento)|
        '                (1)EXENTO__________   |(si existiera)
        '                   (2)GRAVADO______   |(totaltri - exento)
        '                                      |
        'FORMULA DE MONTO TRIPLE: SUELDO_DIARIO(con prosocial)/8 * 3 * Horas
        '________________________________________________________
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Arr(0) = (.SueldoDiario / 8) * 3 * Horas
                    Arr(2) = Arr(0)
                    Arr(2) = Arr(0)

                End If
                Return Arr                'ARREGLO DE SALIDA.................................
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours as SueldoDiario / 8 × 2 × Horas and splits the amount against U, the
    ''' minimum wage from MOD_FUNCIONES.GetSalarioMinimo_. A worker earning U or less has the whole
    ''' amount exempt. Above U, half the amount is exempt up to Z = U × 5 × nExentos, and the rest
    ''' is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()

        'ARREGLO DE SALIDA__________________________________
        '                (0) MONTO TOTAL PRSONAL DBL
        '      +         (1) MONTO DEL EXCENTE PERSONAL        DBL
        '                (2) MONTO DEL GRAVADO PERSONAL DBL
        '                                                  ||
        'FORMULAS ___________________________________________________
        '(0) TOTAL HE DBL = (lab_i * 2) * HE_dobles
        '(1) EX  HE DBL = Imss DF * 5 * nExentos  
        '(2) GR  HE DBL = TOTAL HE DBL - EX HE DBL         

        Dim U As Double
        Dim Z As Double
        ' Arr(3) gives four slots, 0 to 3; callers read only 0 to 2.
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        '                (0) MONTO TOTAL PRSONAL DBL
                        ' TOTAL DBL PERSONAL
                        U = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: U 200 and nExentos 1 give Z 1000. SueldoDiario 400 and 18 hours
                        ' give 1800; half is 900 ≤ 1000, so 900 is exempt and 900 taxable. 24
                        ' hours give 2400; half is 1200 > Z, so 1000 is exempt and 1400 taxable.
                        Z = U * 5 * nExentos
                        Arr(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' In this branch slot 2 stays 0, so the caller adds nothing to PGR1 for
                        ' these hours.
                        If mTRABAJADOR.SueldoDiario <= U Then  'lab_i <= imssDF 
                            Arr(1) = Arr(0)

                        Else                'lab_i> imssDF
                            If (Arr(0) / 2) <= Z Then
                                Arr(1) = Arr(0) / 2
                                Arr(2) = Arr(0) / 2
                            Else
                                Arr(1) = Z
                                Arr(2) = Arr(0) - Z
                            End If
                        End If
                    End If

                    ' Horas of 0 or less skip the computation and return the zero-filled array.
                    Return Arr                'ARREGLO DE SALIDA.................................
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices rest days at SueldoDiario × 2 × Dias and splits exempt from taxable with the same
    ''' rules as the double-hours helper, using the nExentos passed in. For example, SueldoDiario
    ''' 400 and 1 day give 800; with U 200 and nExentos 2, Z is 2000, so half (400) is exempt and
    ''' 400 is taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) As Double()

        'ARREGLO DE SALIDA______________________________________________
        '                (0) MONTO DIAS DESCANSOS LIDERES facadollar.DES = fac.SuDia*2*dias
        '      +         (1) MONTO DEL EXCENTE        facadollar.DES_EX
        'FORMULAS ___________________________________________________
        '(0) Tot NDESC =   facadollar.DES = fac.SuDia*2*dias
        '(1) EX NDESC = Imss DF * 5 * nExentos  
        '(2) GR NDESC = Tot NDESC - EX NDESC    
        Dim U As Double
        Dim Z As Double
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        '                (0) MONTO TOTAL PRSONAL DBL
                        U = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Z = U * 5 * nExentos
                        '(0) Tot NDES =   facadollar.DES = fac.SuDia*2*dias
                        Arr(0) = mTRABAJADOR.SueldoDiario * 2 * Dias


                        If mTRABAJADOR.SueldoDiario <= U Then  'lab_i <= imssDF 
                            Arr(1) = Arr(0)

                        Else                'lab_i> imssDF
                            If (Arr(0) / 2) <= Z Then
                                '(1) EX HE DOMC = Z
                                Arr(1) = Arr(0) / 2
                                '(2) GR DOMC = Arr(0) - TOT DOMC
                                Arr(2) = Arr(0) / 2
                            Else
                                Arr(1) = Z
                                Arr(2) = Arr(0) - Z

                            End If
                        End If
                    End If

                    Return Arr                'ARREGLO DE SALIDA.................................
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices holiday days at SueldoDiario × 2 × Dias with the same exempt and taxable split, but
    ''' replaces the nExentos argument with the days rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) As Double()

        'ARREGLO DE SALIDA______________________________________________
        '                (0) MONTO DIAS DESCANSOS LIDERES facadollar.DES = fac.SuDia*2*dias
        '      +         (1) MONTO DEL EXCENTE        facadollar.DES_EX
        'FORMULAS ___________________________________________________
        '(0) Tot NDESC =   facadollar.DES = fac.SuDia*2*dias
        '(1) EX NDESC = Imss DF * 5 * nExentos  
        '(2) GR NDESC = Tot NDESC - EX NDESC    
        Dim U As Double
        Dim Z As Double
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        '                (0) MONTO TOTAL PRSONAL DBL
                        U = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up to a whole number: 2.5 gives 3 and 2 stays 2, so each
                        ' started holiday day adds U × 5 to the exempt cap.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Z = U * 5 * nExentos
                        '(0) Tot NDES =   facadollar.DES = fac.SuDia*2*dias
                        Arr(0) = mTRABAJADOR.SueldoDiario * 2 * Dias


                        ' A worker at or below the minimum wage keeps the whole holiday amount
                        ' exempt, with slot 2 left at 0.
                        If mTRABAJADOR.SueldoDiario <= U Then  'lab_i <= imssDF 
                            Arr(1) = Arr(0)

                        Else                'lab_i> imssDF
                            If (Arr(0) / 2) <= Z Then
                                '(1) EX HE DOMC = Z
                                Arr(1) = Arr(0) / 2
                                '(2) GR DOMC = Arr(0) - TOT DOMC
                                Arr(2) = Arr(0) / 2
                            Else
                                Arr(1) = Z
                                Arr(2) = Arr(0) - Z

                            End If
                        End If
                    End If

                    Return Arr                'ARREGLO DE SALIDA.................................
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Advance concept "12" takes the first nonzero of Cap1, Cap2 and Cap3; with all three at 0,
    ''' the entry Total is kept. The amount goes whole to PGR1 and nothing is exempt.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then 'De chequecito
                    .Item("12").Total = .Item("12").Cap1
                Else
                    If .Item("12").Cap2 <> 0 Then
                        .Item("12").Total = .Item("12").Cap2
                    Else
                        If .Item("12").Cap3 <> 0 Then
                            .Item("12").Total = .Item("12").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13" follows the same Cap1, Cap2, Cap3 precedence, is wholly taxable and is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then 'De chequecito
                    .Item("13").Total = .Item("13").Cap1
                Else
                    If .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    Else
                        If .Item("13").Cap3 <> 0 Then
                            .Item("13").Total = .Item("13").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13A" uses the same precedence under its own code, so it and "13" can both be paid
    ''' in one period without overwriting each other.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then 'De chequecito
                    .Item("13A").Total = .Item("13A").Cap1
                Else
                    If .Item("13A").Cap2 <> 0 Then
                        .Item("13A").Total = .Item("13A").Cap2
                    Else
                        If .Item("13A").Cap3 <> 0 Then
                            .Item("13A").Total = .Item("13A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
