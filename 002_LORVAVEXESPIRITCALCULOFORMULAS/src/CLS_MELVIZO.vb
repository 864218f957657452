' Computes payroll perception concepts for one worker and one period, and writes each result into
' the shared concept collection, which is keyed by code strings. Each public p_ method fills a
' concept's Total, Exento and Gravado. Most of them also add that Total into the running PGR1
' accumulator, so each should run once per calculation, and only after the concepts it reads
' (DVIG, DPXP, DPEND) are set. p_10_HORAS_EXTRAS_ totals the worker's overtime records and splits
' the hours into double and triple pay. Its private helpers divide double pay into an exempt part,
' capped at five minimum wages per unit, and a taxed remainder. Errors are shown in a message box
' and then swallowed, which can leave the collection partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.CAPTURA_HORAS_EXTRAS.CLS_CAPTURA_HORAS_EXTRAS
Imports LORVAVEX.CONSULTA_TIEMPO_EXTRA.CLS_TIEMPOS_EXTRAS

Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out salary concept 01 from captured input or from the DVIG day count. When the worker
    ''' had a movement in the period, the days are split at DiasMovimiento. Example: SueldoDiario
    ''' 300, SalarioAnterior 250, DVIG 15 and DiasMovimiento 5 give 300*5 + 250*10 = 4000. Returns
    ''' no value; results live in the concept collection.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim TotalSueldoNVO As Double
                    Dim TotalSueldoVIG As Double

                    With .Item("01")
                        ' Capturado means manual input overrides the computed amount.
                        If .Capturado Then
                            If .Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                                ' Writing the captured days back into DVIG means anything that
                                ' reads DVIG afterwards sees the overridden day count.
                                mCONCEPTOS.Item("DVIG").Total = .Cap1   'DÍAS DE SUELDO DE VIGENTE
                                .Total = mTRABAJADOR.SueldoDiario * .Cap1
                            ' Cap2 is taken as a ready amount, not as days. If both Cap1 and Cap2
                            ' are zero, the salary is 0.
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                .Total = 0
                            End If
                        Else
                            ' Cap1 records the DVIG days that the uncaptured total is computed
                            ' from.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            ' When MovimientoEnPeriodoActual is true, DiasMovimiento days are paid
                            ' at the current daily salary and the remaining DVIG days at
                            ' SalarioAnterior.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                TotalSueldoNVO = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                TotalSueldoVIG = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                                .Total = TotalSueldoNVO + TotalSueldoVIG
                            Else
                                .Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVIG").Total
                            End If
                        End If
                        ' Salary has no exempt part, so Gravado equals Total.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                        ' PGR1 is only ever increased, so running this method twice adds the
                        ' salary twice.
                        With mCONCEPTOS.Item("PGR1")
                            .Total = .Total + mCONCEPTOS.Item("01").Total
                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure, such as a missing concept key, is only reported; any values assigned
            ' before it stay in place.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Paternity leave concept 02P. A captured nonzero Cap1 is the amount itself; otherwise the pay
    ''' is DPXP days times the daily salary, for example 5 days at 300 give 1500. It is fully taxed
    ''' and, unlike most concepts here, not added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 03 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount. If all three are
    ''' zero, Total keeps its previous value rather than being reset, and that value still goes into
    ''' PGR1 as a fully taxed amount.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("03").Total
                End With

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs the same first-nonzero selection on concept 03 as p_03_BONIFICACION_ANUAL_, so calling
    ''' both for one worker adds concept 03 into PGR1 once per call.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("03").Total
                End With

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 04 is paid per captured unit: Cap1 times the CuartosExtras rate from gPARAMS02. For
    ''' example, 3 units at a rate of 120 give 360. Without a capture or with a zero Cap1, the
    ''' existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With .Item("04")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * gPARAMS02.CuartosExtras
                        End If
                    End If

                End With
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("04").Total
                End With

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 04A takes the captured Cap1 as its amount, even when that is zero. If nothing was
    ''' captured, its current Total passes unchanged into PGR1.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With .Item("04A")
                    If .Capturado Then
                        .Total = .Cap1
                    End If
                End With
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("04A").Total
                End With

                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pending-days concept 05 pays DPEND days times the daily salary. Captured nonzero DPEND days
    ''' are used directly. Otherwise, days are counted from the last movement up to the period
    ''' start, but only when the worker had no perceptions last period and that movement was A or R.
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

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' Only a movement dated inside the previous period counts; outside that
                    ' window, 05 keeps whatever Total it had.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts calendar days the same way as
                        ' DateInterval.Day. A movement on the 10th with the period starting on the
                        ' 16th gives 6 days, which is 1800 at a daily salary of 300.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' 05 is added to PGR1 whether or not this call changed it, so an untouched 05
                ' still contributes its prior Total.
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("05").Total
                End With

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays overtime, holiday and rest-day work from the worker's time records. The records are
    ''' summed; hours up to 18 go to concept 10 at double pay, and any excess goes to 11 at triple
    ''' pay. Holidays go to 17 and rest days to 18. Exempt parts collect in EX10, EX17 and EX18 and
    ''' finally in EXEN, while taxed parts go to PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Without a record collection, nothing is reset or paid, and the concepts keep their
        ' earlier values.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            With mCONCEPTOS
                ' Only 10, EX10, 11 and BIMS are cleared here. The values of 17, 18, EX17, EX18
                ' and EXEN are increased below without being reset, so they need to start at zero
                ' for one correct run.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                ' TiempoTotal is a fresh record used only as an accumulator; its IsSemanaTrunca
                ' value later chooses which set of counts gets paid.
                Dim TiempoTotal As CLS_TIEMPoEXTRA = New CLS_TIEMPoEXTRA
                ' Sums every record's rest-day, holiday and overtime counts. TiempoTotal.Total
                ' counts each record whose Semana differs from the one before it; the first record
                ' is not counted. ClavePeriodo and Semana end up as the last record's.
                Dim PrimerRegistro As Boolean = True
                For Each tx As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With tx
                        TiempoTotal.DescansoActuales = TiempoTotal.DescansoActuales + .DescansoActuales
                        TiempoTotal.DescansoAnteriores = TiempoTotal.DescansoAnteriores + .DescansoAnteriores
                        TiempoTotal.DescansoTotal = TiempoTotal.DescansoTotal + .DescansoTotal
                        TiempoTotal.FestivoActual = TiempoTotal.FestivoActual + .FestivoActual
                        TiempoTotal.FestivoAnteriores = TiempoTotal.FestivoAnteriores + .FestivoAnteriores
                        TiempoTotal.FestivoTotal = TiempoTotal.FestivoTotal + .FestivoTotal
                        TiempoTotal.HorasExtraActuales = TiempoTotal.HorasExtraActuales + .HorasExtraActuales
                        TiempoTotal.HorasExtraAnteriores = TiempoTotal.HorasExtraAnteriores + .HorasExtraAnteriores
                        TiempoTotal.HorasExtraTotales = TiempoTotal.HorasExtraTotales + .HorasExtraTotales
                        TiempoTotal.ClavePeriodo = .ClavePeriodo
                        ' Example: Semana values 1, 1, 2 give a Total of 1, while a single record,
                        ' or records all in the same week, give 0.
                        TiempoTotal.Total += IIf(Not PrimerRegistro AndAlso TiempoTotal.Semana <> .Semana, 1, 0)
                        PrimerRegistro = False
                        TiempoTotal.Semana = .Semana
                    End With
                Next

                'VARIABLES
                Dim HorasRestantesDblAnteriores As Double = 0
                Dim Dobles1 As Double, Dobles2 As Double, Dobles3 As Double
                Dim Triples1 As Double, Triples2 As Double, Triples3 As Double
                Dim HorasExceso As Double
                Dim HorasExtraReal As Double
                Dim Descansos As Double()
                Dim Festivos(3) As Double
                Dim HorasExtrasDobles As Double()
                Dim HorasExtrasTriples As Double()
                Dim Horas As Double

                'Horas Extra
                Horas = IIf(TiempoTotal.Total > 0, 2, 1)
                ' Horas, set just above, is 2 when the records span more than one week and 1
                ' otherwise. It serves as the nExentos multiplier for every exempt ceiling below.
                ' Total is cleared once it has served as the week counter.
                TiempoTotal.Total = 0
                ' When the week is not truncated, the current-period counts (Actuales) are paid;
                ' the Else branch pays the Anteriores counts instead.
                If Not TiempoTotal.IsSemanaTrunca Then


                    ' Hours beyond 18 are split off. For example, 22 actual hours pay 18 at the
                    ' double rate into 10 and 4 at the triple rate into 11.
                    If TiempoTotal.HorasExtraActuales > 18 Then
                        HorasExceso = TiempoTotal.HorasExtraActuales - 18
                        HorasExtraReal = 18
                        ' The helper returns the total, exempt and taxed amounts in slots 0, 1 and
                        ' 2. The exempt part goes to EX10 and to the Exento of 10; the taxed part
                        ' goes to PGR1.
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, 0, CInt(Horas))
                        .Item("10").Cap1 += HorasExtraReal
                        .Item("10").Total += HorasExtrasDobles(0)
                        .Item("EX10").Total += HorasExtrasDobles(1)
                        .Item("PGR1").Total += HorasExtrasDobles(2)
                        .Item("10").Exento += HorasExtrasDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'horasExedentes
                        HorasExceso = (TiempoTotal.HorasExtraActuales - 18)
                        ' A nonzero Cap1 already on concept 11 replaces the computed excess as the
                        ' number of triple-paid hours.
                        If .Item("11").Cap1 <> 0 Then
                            HorasExceso = .Item("11").Cap1
                        End If
                        'COLUMNA 3 horas exedentes 
                        HorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExceso)
                        ' Triple pay is fully taxed: its whole amount goes to PGR1, and the Exento
                        ' of 11 is zero.
                        .Item("11").Cap1 += HorasExceso
                        .Item("11").Total += HorasExtrasTriples(0)
                        .Item("PGR1").Total += HorasExtrasTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        ' With 18 hours or fewer, all hours are paid double, and triple pay
                        ' happens only when 11 already holds captured hours.
                        HorasExtraReal = TiempoTotal.HorasExtraActuales

                        'COLUMNA 2 horas dobles
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, 0, CInt(Horas))
                        .Item("10").Cap1 += HorasExtraReal
                        .Item("10").Total += HorasExtrasDobles(0)
                        .Item("EX10").Total += HorasExtrasDobles(1)
                        .Item("PGR1").Total += HorasExtrasDobles(2)
                        .Item("10").Exento += HorasExtrasDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'horasExedentes
                        If .Item("11").Cap1 <> 0 Then
                            HorasExceso = .Item("11").Cap1
                            'COLUMNA 3 horas exedentes 
                            HorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExceso)
                            .Item("11").Cap1 += HorasExceso
                            .Item("11").Total += HorasExtrasTriples(0)
                            .Item("PGR1").Total += HorasExtrasTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If

                    'Festivos
                    If .Item("17").Cap2 <> 0 Then
                        ' A nonzero Cap2 on 17 fixes the holiday Total at that amount. Even so,
                        ' the exempt split from SUB_FESTIVO_ is still added to EX17, PGR1 and the
                        ' Exento of 17.
                        Dobles1 = TiempoTotal.FestivoActual
                        Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dobles1, HorasExtrasDobles(1), Horas)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += Festivos(1)
                        .Item("PGR1").Total += Festivos(2)
                        .Item("17").Exento += Festivos(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Otherwise, holiday days are paid double through SUB_FESTIVO_, whose
                        ' exempt ceiling is based on the number of days rounded up.
                        Dobles1 = TiempoTotal.FestivoActual
                        'COLUMNA 2 batch dobles
                        Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dobles1, HorasExtrasDobles(1), Horas)
                        .Item("17").Cap1 += Dobles1
                        .Item("17").Total += Festivos(0)
                        .Item("EX17").Total += Festivos(1)
                        .Item("PGR1").Total += Festivos(2)
                        .Item("17").Exento += Festivos(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If

                    'Descansos
                    Dobles1 = TiempoTotal.DescansoActuales
                    'COLUMNA 2 batch dobles
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dobles1, HorasExtrasDobles(1) + Festivos(1), Horas)
                    ' Rest days always go through SUB_DESCANSO_ at double the daily salary. The
                    ' overtime and holiday exempt amounts are passed in as MontoAnterior.
                    .Item("18").Cap1 += Dobles1
                    .Item("18").Total += Descansos(0)
                    .Item("EX18").Total += Descansos(1)
                    .Item("PGR1").Total += Descansos(2)
                    .Item("18").Exento += Descansos(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else

                    ' For a truncated week, the same 18-hour limit is applied to the
                    ' previous-period counts (Anteriores).
                    Dim TotalHrsExtras As Double = 18

                    If TiempoTotal.HorasExtraAnteriores > 18 Then
                        HorasExceso = TiempoTotal.HorasExtraAnteriores - TotalHrsExtras
                        HorasExtraReal = TotalHrsExtras
                        'COLUMNA 2 horas dobles
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, 0, CInt(Horas))
                        Dobles1 = HorasExtrasDobles(0)
                        Dobles2 = HorasExtrasDobles(1)
                        Dobles3 = HorasExtrasDobles(2)
                        ' The helper is called a second time, with the first call's exempt amount
                        ' as MontoAnterior. Only this second result is posted; the Dobles locals
                        ' keep the first one.
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, Dobles2, CInt(Horas))
                        .Item("10").Cap1 += HorasExtraReal
                        .Item("10").Total += HorasExtrasDobles(0)
                        .Item("EX10").Total += HorasExtrasDobles(1)
                        .Item("PGR1").Total += HorasExtrasDobles(2)
                        'horasExedentes
                        'COLUMNA 3 horas exedentes
                        HorasExceso = TiempoTotal.HorasExtraAnteriores - TotalHrsExtras
                        HorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExceso)
                        Triples1 = HorasExtrasTriples(0)
                        Triples2 = HorasExtrasTriples(1)
                        Triples3 = HorasExtrasTriples(2)
                    Else
                        'COLUMNA 2 BATCH DOBLES
                        HorasExtraReal = TiempoTotal.HorasExtraAnteriores
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, 0, CInt(Horas))
                        Dobles1 = HorasExtrasDobles(0)
                        Dobles2 = HorasExtrasDobles(1)
                        Dobles3 = HorasExtrasDobles(2)
                        HorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtraReal, Dobles2, CInt(Horas))
                        .Item("10").Cap1 += HorasExtraReal
                        .Item("10").Total += HorasExtrasDobles(0)
                        .Item("EX10").Total += HorasExtrasDobles(1)
                        .Item("PGR1").Total += HorasExtrasDobles(2)
                    End If


                    'Festivos 
                    If .Item("17").Cap2 <> 0 Then
                        ' A nonzero Cap2 sets the holiday Total directly, and in this branch
                        ' nothing is added to EX17 or PGR1.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        Dobles1 = TiempoTotal.FestivoAnteriores
                        'COLUMNA 2 batch dobles
                        Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dobles1, HorasExtrasDobles(1), Horas)
                        HorasRestantesDblAnteriores = Festivos(0)
                        Dobles2 = Festivos(1)
                        Dobles3 = Festivos(2)
                        ' The second call receives the first call's total, Festivos(0), as
                        ' MontoAnterior, and its results are the ones posted.
                        Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dobles1, HorasRestantesDblAnteriores, Horas)
                        .Item("17").Cap1 += Dobles1
                        .Item("17").Total += Festivos(0)
                        .Item("EX17").Total += Festivos(1)
                        .Item("PGR1").Total += Festivos(2)
                    End If

                    'Descansos 
                    Dobles1 = TiempoTotal.DescansoAnteriores
                    'COLUMNA 2 batch dobles
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dobles1, HorasExtrasDobles(1) + Festivos(1), Horas)
                    ' When Cap2 on 17 was set, Festivos is still the zero-filled four-slot array
                    ' declared above, so the rest-day call received only the overtime exempt
                    ' amount.
                    HorasRestantesDblAnteriores = Descansos(0)
                    Dobles2 = Descansos(1)
                    Dobles3 = Descansos(2)
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dobles1, HorasRestantesDblAnteriores, Horas)
                    .Item("18").Cap1 += Dobles1
                    .Item("18").Total += Descansos(0)
                    .Item("EX18").Total += Descansos(1)
                    .Item("PGR1").Total += Descansos(2)

                End If

                'EXENTOS TOTALES
                .Item("EXEN").Total += .Item("EX10").Total
                ' EXEN is only ever increased, so running this method twice counts the three
                ' exempt totals twice.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple overtime pay uses an hourly rate of SueldoDiario/8, times 3, times Horas; for
    ''' example, 400 daily and 4 hours give 50*3*4 = 600. The amount is returned in slot 0 and, as
    ''' taxed, in slot 2, while slot 1 stays 0. Zero or negative hours return all zeros. On error
    ''' the function returns Nothing, which makes the caller's indexing fail into the caller's own
    ''' handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Triples(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Triples(0) = (.SueldoDiario / 8) * 3 * Horas
                    Triples(2) = Triples(0)
                    Triples(2) = Triples(0)
                End If
            End With
            Return Triples
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Double overtime pay, split into total (slot 0), exempt (slot 1) and taxed (slot 2). The pay
    ''' is SueldoDiario/8 * 2 * Horas. A worker earning at most the minimum wage is fully exempt.
    ''' Otherwise, half the pay is exempt up to MaxExentos, and the rest is taxed. Zero or negative
    ''' hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim Dobles(3) As Double
        Dim SalarioMinimo As Double, MaxExentos As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Example: a minimum wage of 200 and nExentos of 1 give a ceiling of 1000.
                    ' Nine hours at 400 daily pay 900, so 450 is exempt and 450 taxed. At 30 hours
                    ' the pay is 3000, so the exempt part stops at 1000 and 2000 is taxed.
                    MaxExentos = SalarioMinimo * 5 * nExentos

                    'Cálculo del Pago Doble 
                    Dobles(0) = (.SueldoDiario / 8) * 2 * Horas 'Monto Doble

                    'Si Sueldo a <= a Salario Mínimo
                    If .SueldoDiario <= SalarioMinimo Then
                        ' In the fully exempt case, slot 2 stays zero, so nothing reaches PGR1.
                        Dobles(1) = Dobles(0)                        'Se marca como 100% exento 
                    ElseIf (Dobles(0) / 2) <= MaxExentos Then
                        Dobles(1) = Dobles(0) / 2
                        Dobles(2) = Dobles(0) / 2
                    Else
                        Dobles(1) = MaxExentos                       'Lo que no sea igual o menor a 5 veces sm
                        Dobles(2) = Dobles(0) - MaxExentos
                    End If


                End If
            End With
            Return Dobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same exempt and taxed split as the overtime helper, but its base is whole days:
    ''' SueldoDiario * 2 * Dias, so 2 rest days at 300 give 1200. nExentos comes from the caller, as
    ''' 1 or 2.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Dobles(3) As Double
        Dim SalarioMinimo As Double, MaxExentos As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    'Cálculo del Pago Doble 
                    SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    MaxExentos = SalarioMinimo * 5 * nExentos

                    Dobles(0) = .SueldoDiario * 2 * Dias 'Monto Doble

                    'Cálculo de Monto exento
                    If .SueldoDiario <= SalarioMinimo Then
                        Dobles(1) = Dobles(0)                        'Se marca como 100% exento 
                    ElseIf (Dobles(0) / 2) <= MaxExentos Then
                        Dobles(1) = Dobles(0) / 2
                        Dobles(2) = Dobles(0) / 2
                    Else
                        Dobles(1) = MaxExentos                       'Lo que no sea igual o menor a 5 veces sm
                        Dobles(2) = Dobles(0) - MaxExentos
                    End If

                End If
            End With
            Return Dobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Holiday pay uses the same split by days. It ignores the nExentos passed in and recomputes it
    ''' as Dias rounded up to a whole number.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Dobles(3) As Double
        Dim SalarioMinimo As Double, MaxExentos As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    'Cálculo del Pago Doble 
                    SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: Dias of 1.5 gives 2, and Dias of 2 stays 2. With a minimum wage of
                    ' 200, that sets a 2000 exempt ceiling.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    MaxExentos = SalarioMinimo * 5 * nExentos

                    Dobles(0) = .SueldoDiario * 2 * Dias 'Monto Doble

                    'Cálculo de Monto exento
                    If .SueldoDiario <= SalarioMinimo Then
                        Dobles(1) = Dobles(0)                        'Se marca como 100% exento 
                    ElseIf (Dobles(0) / 2) <= MaxExentos Then
                        Dobles(1) = Dobles(0) / 2
                        Dobles(2) = Dobles(0) / 2
                    Else
                        Dobles(1) = MaxExentos                       'Lo que no sea igual o menor a 5 veces sm
                        Dobles(2) = Dobles(0) - MaxExentos
                    End If

                End If
            End With
            Return Dobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 uses the same first-nonzero pick among Cap1, Cap2 and Cap3 as concept 03; it is
    ''' fully taxed and added to PGR1, and keeps its old Total when all three are zero.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("12").Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("12").Total
                End With

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 13 follows the same first-nonzero capture rule; it is fully taxed and its Total is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("13").Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("13").Total
                End With

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13A follows the same first-nonzero capture rule, with no exempt part, and is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("13A").Cap1 <> 0 Then ' SUELDO DÌAS OBLIGATORIO
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("13A").Total
                End With

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try

    End Function

End Class
