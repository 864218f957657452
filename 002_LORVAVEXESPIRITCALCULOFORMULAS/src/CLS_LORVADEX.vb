' Computes payroll earnings concepts for one worker in one period, writing Total, Exento and
' Gravado on entries of a shared concept collection keyed by short codes such as "01", "10" or
' "13A". Most public methods take a manually captured value from Cap1, Cap2 or Cap3 when one is
' present, and otherwise derive the amount from the worker's daily salary. Most then add their
' result into the running entry "PGR1", so that entry reflects every such method run against the
' same collection. The overtime method first merges all time-extra records into one accumulator,
' then passes hours and days to private helpers. Each helper returns an array of amount, exempt
' part and taxable part, with the exemption capped from the minimum wage given by
' GetSalarioMinimo_. Every method catches its own exceptions and shows them in a message box,
' leaving any values already written in place.
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ' SUELDO ______________________________________________
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim cCalculo As Double
                Dim cCalculoAnterior As Double
                With mCONCEPTOS
                    With mPERIODO
                        ' When captured, Cap1 is read as a number of days: it is copied into DVIG
                        ' and multiplied by the daily salary. For example, Cap1 7 at SueldoDiario
                        ' 300 gives 2100. If Cap1 is zero, a nonzero Cap2 is taken as a ready
                        ' amount. If both are zero, the salary is zero.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' Not captured: the days come from whatever DVIG.Total already holds.
                            ' They are written back into Cap1 so the quantity shows against
                            ' concept 01 as if it had been captured.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            ' A salary movement inside the period splits the days. DiasMovimiento
                            ' days are paid at the new daily salary and the rest at
                            ' SalarioAnterior. For example, DVIG 7, DiasMovimiento 3, SueldoDiario
                            ' 300 and SalarioAnterior 250 give 900 + 4 × 250 = 1900.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) Then
                                cCalculo = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                cCalculoAnterior = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                                mCONCEPTOS.Item("01").Total = cCalculo + cCalculoAnterior
                            Else
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVIG").Total
                            End If
                        End If
                        ' Salary has no exempt part here, so Gravado always equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

                        ' Uses += rather than assignment, so PGR1 sums every concept method run on
                        ' this collection. Calling this method twice adds the salary twice.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed. Values set before the failure stay in the
            ' collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ' 02P PASE DE PERMISO DE PATERNIDAD
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Unlike most neighbouring concepts, this one is not added into PGR1 here.
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    ' A captured Cap1 is taken as the amount itself, not as days.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Not captured: DPXP.Total is treated as days and paid at the daily salary.
                    ' For example, 5 days at 300 gives 1500.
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

    ' 03		BONIFICACION ANUAL
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture among Cap1, Cap2 and Cap3 wins. If all three are zero,
                ' Total keeps whatever value it already had.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 only reads Total, so adding it before Exento and Gravado are set does not
                ' change the result.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ' 03		COMISIONES
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Works on the same key "03" as p_03_BONIFICACION_ANUAL_. If both methods run on
                ' one collection, the same Total is added to PGR1 twice.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ' 04		CUARTOS EXTRAS
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pays only when captured with a nonzero Cap1, multiplying the quantity by the
                ' global rate gPARAMS02.CuartosExtras. For example, 3 at a rate of 150 gives 450.
                ' Otherwise Total keeps its prior value, and that value is still added to PGR1.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ' 04A		BINIFICACION ANUAL
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 becomes the Total even if it is zero.
                If .Item("04A").Capturado Then .Item("04A").Total = .Item("04A").Cap1
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days under concept 05, with the day count kept on DPEND and mirrored into
    ''' 05.Cap1.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured, nonzero Cap1 is used as the day count. A captured zero leaves DPEND
                ' and 05 unchanged.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The automatic path needs no earnings in the previous period and a last
                    ' movement of "A" or "R". Since And and Or do not short-circuit, every operand
                    ' is evaluated.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall within the previous period, bounds included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days between the movement and
                            ' the start of this period. For example, a movement on the 10th and a
                            ' period starting on the 15th give 5 days, which pay 1500 at 300.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Concept 05's Total is added even when neither path updated it in this call.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function


    '------------------------------------------
    '10 	HORAS EXTRAS DOBLES PAGADAS DE DESCANSO, 
    '		FESTIVO Y HORASEXTRAS DOBLES PAGADAS
    '------------------------------------------
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection the method returns before resetting anything, so concepts
        ' 10, 11, EX10 and BIMS keep their earlier values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS							'COLECCION DE CONCEPTOS	
                ' INICILIZANDO VALORES
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                ' The manual triple-hour capture is saved before 11.Cap1 is zeroed, because Cap1
                ' is reused below to accumulate the hours actually paid.
                Dim wkCaptura11 As Double = .Item("11").Cap1
                .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                Dim wkTIEMPoEXTRA As New CLS_TIEMPoEXTRA
                ' Folds every time-extra record into one accumulator. Counters are summed, while
                ' ClavePeriodo and Semana keep the last record's value.
                For Each mTIEMPoEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With mTIEMPoEXTRA
                        With wkTIEMPoEXTRA
                            .DescansoActuales += mTIEMPoEXTRA.DescansoActuales
                            .DescansoAnteriores += mTIEMPoEXTRA.DescansoAnteriores
                            .DescansoTotal += mTIEMPoEXTRA.DescansoTotal
                            .FestivoActual += mTIEMPoEXTRA.FestivoActual
                            .FestivoAnteriores += mTIEMPoEXTRA.FestivoAnteriores
                            .FestivoTotal += mTIEMPoEXTRA.FestivoTotal
                            .HorasExtraActuales += mTIEMPoEXTRA.HorasExtraActuales
                            .HorasExtraAnteriores += mTIEMPoEXTRA.HorasExtraAnteriores
                            .HorasExtraTotales += mTIEMPoEXTRA.HorasExtraTotales
                            .ClavePeriodo = mTIEMPoEXTRA.ClavePeriodo
                            ' Total counts how often Semana changes from one record to the next,
                            ' including against the fresh accumulator's starting value.
                            .Total += IIf(.Semana <> mTIEMPoEXTRA.Semana, 1, 0)
                            .Semana = mTIEMPoEXTRA.Semana
                        End With
                        mTIEMPoEXTRA = Nothing
                    End With
                Next

                Dim wkMontoAnterior As Double = 0 '			'MONTO ANTERIOR DE LA SEMANA
                Dim wkExentoAnterior As Double
                Dim wkGravadoAnterior As Double
                Dim wkMontoTriples As Double
                Dim wkExentoTriples As Double
                Dim wkGravadoTriples As Double
                ' Up to 18 overtime hours are paid double. Only the hours above 18 are paid
                ' triple.
                Dim wkNoS20 As Integer = 18 '				'HORAS EXTRAS DOBLES PERMITIDAS
                Dim wkPercepciones As Double
                ' One week change or more doubles the exemption cap used by the helpers. For
                ' example, a minimum wage of 100 gives a cap of 500 with one week and 1000 with
                ' more.
                Dim wkNExentos As Double = IIf(wkTIEMPoEXTRA.Total > 0, 2, 1)
                Dim wkResult As Double()
                Dim wkResult3 As Double()
                Dim wkResult7 As Double()
                Dim wkResult8 As Double()
                ' The week counter has served its purpose, so Total is cleared.
                wkTIEMPoEXTRA.Total = 0 ' YA SE UTILIZO ENTONCES LOS REINICIALIZO EN 0
                ' A normal week uses the current-period counters (Actuales). A truncated week uses
                ' the previous-period counters (Anteriores).
                If Not wkTIEMPoEXTRA.IsSemanaTrunca Then '	VALIDACION PARA SEMANA TRUNCA
                    ' Example: 22 hours at SueldoDiario 240 (30 per hour). 18 hours are paid
                    ' double for 1080, and 4 are paid triple for 360.
                    If wkTIEMPoEXTRA.HorasExtraActuales > wkNoS20 Then '	HORAS EXTRAS DE 
                        ' *** EXENTAS
                        wkPercepciones = wkNoS20
                        ' Result slots: 0 is the full amount, 1 the exempt part, 2 the taxable
                        ' part.
                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, 0, wkNExentos)
                        .Item("10").Cap1 += wkPercepciones
                        .Item("10").Total += wkResult(0)
                        .Item("EX10").Total += wkResult(1)
                        ' Only the taxable slot of the double hours goes into PGR1, while the
                        ' exempt slot goes to EX10.
                        .Item("PGR1").Total += wkResult(2)
                        .Item("10").Exento += wkResult(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        ' *** FIN EXENTAS
                        ' HORAS EXTRAS TRIPLES ****************
                        wkPercepciones = wkTIEMPoEXTRA.HorasExtraActuales - CInt(wkNoS20)
                        ' A nonzero manual capture replaces the computed number of triple hours.
                        If Not wkCaptura11 = 0 Then wkPercepciones = wkCaptura11 ' CAPTURA MANUAL
                        wkResult3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wkPercepciones)
                        .Item("11").Cap1 += wkPercepciones
                        .Item("11").Total += wkResult3(0)
                        ' For triples, slot 2 equals the full amount, so all of it reaches PGR1.
                        .Item("PGR1").Total += wkResult3(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        ' *** EXENTAS
                        wkPercepciones = wkTIEMPoEXTRA.HorasExtraActuales ' NO ES MAYOR A 18 ENTONCESS TODO SON DOBLES sin triples
                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, 0, wkNExentos)
                        .Item("10").Cap1 += wkPercepciones
                        .Item("10").Total += wkResult(0)
                        .Item("EX10").Total += wkResult(1)
                        .Item("PGR1").Total += wkResult(2)
                        .Item("10").Exento += wkResult(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        ' *** FIN EXENTAS
                        ' *** GRAVADAS **************************
                        If Not wkCaptura11 = 0 Then '		'CAPTURA MANUAL
                            wkPercepciones = wkCaptura11
                            wkResult3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wkPercepciones)
                            .Item("11").Cap1 += wkPercepciones
                            .Item("11").Total += wkResult3(0)
                            .Item("PGR1").Total += wkResult3(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    ' *******************************************
                    ' FESTIVOS
                    If Not .Item("17").Cap2 = 0 Then
                        ' A nonzero Cap2 fixes the holiday Total. The exempt part is still
                        ' computed from the FestivoActual days.
                        wkPercepciones = wkTIEMPoEXTRA.FestivoActual
                        wkResult7 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkResult(1), wkNExentos)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += wkResult7(1)
                        .Item("PGR1").Total += wkResult7(2)
                        .Item("17").Exento += wkResult7(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Without Cap2, the holiday days are logged in Cap1 and the helper's
                        ' amount is added to Total.
                        wkPercepciones = wkTIEMPoEXTRA.FestivoActual
                        wkResult7 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkResult(1), wkNExentos)
                        .Item("17").Cap1 += wkPercepciones
                        .Item("17").Total += wkResult7(0)
                        .Item("EX17").Total += wkResult7(1)
                        .Item("PGR1").Total += wkResult7(2)
                        .Item("17").Exento += wkResult7(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                    ' DESCANSOS
                    wkPercepciones = wkTIEMPoEXTRA.DescansoActuales
                    ' Rest days worked are paid double, using the current-period day count.
                    wkResult8 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkResult(1) + wkResult7(1), wkNExentos)
                    .Item("18").Cap1 += wkPercepciones
                    .Item("18").Total += wkResult8(0)
                    .Item("EX18").Total += wkResult8(1)
                    .Item("PGR1").Total += wkResult8(2)
                    .Item("18").Exento += wkResult8(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    ' *** CALCULO DE SEMANA TRUNCA
                    ' HORAS EXTRAS DOBLES Y TRIPLES
                    If wkTIEMPoEXTRA.HorasExtraAnteriores > wkNoS20 Then '	HORAS EXTRAS DOBLES PAGADAS
                        ' Truncated week, more than 18 hours: the helper runs twice. The first
                        ' result is held in the wk...Anterior variables, and the second result is
                        ' the one posted.
                        wkPercepciones = wkNoS20
                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, 0, wkNExentos)
                        wkMontoAnterior = wkResult(0)
                        wkExentoAnterior = wkResult(1)
                        wkGravadoAnterior = wkResult(2)
                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, wkExentoAnterior, wkNExentos)
                        .Item("10").Cap1 += wkPercepciones
                        .Item("10").Total += wkResult(0)
                        .Item("EX10").Total += wkResult(1)
                        .Item("PGR1").Total += wkResult(2)

                        ' Triple hours beyond 18 are computed into the wk...Triples variables.
                        wkPercepciones = wkTIEMPoEXTRA.HorasExtraAnteriores - CInt(wkNoS20)
                        wkResult3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wkPercepciones)
                        wkMontoTriples = wkResult3(0)
                        wkExentoTriples = wkResult3(1)
                        wkGravadoTriples = wkResult3(2)
                    Else
                        ' Truncated week, 18 hours or fewer: all previous-period hours are paid
                        ' double through the same two-call sequence.
                        wkPercepciones = wkTIEMPoEXTRA.HorasExtraAnteriores
                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, 0, wkNExentos)
                        wkMontoAnterior = wkResult(0)
                        wkExentoAnterior = wkResult(1)
                        wkGravadoAnterior = wkResult(2)

                        wkResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wkPercepciones, wkExentoAnterior, wkNExentos)
                        .Item("10").Cap1 += wkPercepciones
                        .Item("10").Total += wkResult(0)
                        .Item("EX10").Total += wkResult(1)
                        .Item("PGR1").Total += wkResult(2)
                    End If
                    ' *******************************************
                    ' FESTIVOS
                    If .Item("17").Cap2 Then
                        ' Cap2 is a Double used as a condition, so any nonzero value counts as
                        ' true and sets the holiday Total directly.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        ' The holiday helper runs twice on the previous-period days, and the
                        ' second result is posted.
                        wkPercepciones = wkTIEMPoEXTRA.FestivoAnteriores
                        wkResult7 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkResult(1), wkNExentos)
                        wkMontoAnterior = wkResult7(0)
                        wkExentoAnterior = wkResult7(1)
                        wkGravadoAnterior = wkResult7(2)

                        wkResult7 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkMontoAnterior, wkNExentos)
                        .Item("17").Cap1 += wkPercepciones
                        .Item("17").Total += wkResult7(0)
                        .Item("EX17").Total += wkResult7(1)
                        .Item("PGR1").Total += wkResult7(2)
                    End If
                    ' Previous-period rest days follow the same two-call pattern, and the second
                    ' result is posted.
                    wkPercepciones = wkTIEMPoEXTRA.DescansoAnteriores
                    wkResult8 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkResult(1) + wkResult7(1), wkNExentos)
                    wkMontoAnterior = wkResult8(0)
                    wkExentoAnterior = wkResult8(1)
                    wkGravadoAnterior = wkResult8(2)

                    wkResult8 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wkPercepciones, wkMontoAnterior, wkNExentos)
                    .Item("18").Cap1 += wkPercepciones
                    .Item("18").Total += wkResult8(0)
                    .Item("EX18").Total += wkResult8(1)
                    .Item("PGR1").Total += wkResult8(2)
                End If
                ' EXEN gathers the exempt totals of 10, 17 and 18. EX10 was reset at the top of
                ' this method; EX17 and EX18 were not.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            ' The error is shown and swallowed. Any concepts already updated keep their partial
            ' values.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple overtime is paid at three times the hourly rate, where the hourly rate is the daily
    ''' salary divided by 8. For example, 240 / 8 × 3 × 4 hours = 360. Slot 2 equals the amount and
    ''' slot 1 stays 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim pMatriz(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    pMatriz(0) = .SueldoDiario / 8 * 3 * Horas
                    pMatriz(2) = pMatriz(0)
                    pMatriz(2) = pMatriz(0)
                End If
            End With
            Return pMatriz
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Double overtime is paid at twice the hourly rate, where the hourly rate is the daily salary
    ''' divided by 8. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim pMatriz(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim wkSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Exemption cap: five times the minimum wage, multiplied by the week
                        ' factor from the caller.
                        Dim wkMontoExento As Double = wkSalarioMinimo * 5 * nExentos
                        pMatriz(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas                   '	Se canbio a 2 de 22/11/2007
                        ' At or below the minimum wage, the whole amount is exempt and slot 2
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= wkSalarioMinimo Then            '	SALARIO NO MAYOR AL SM
                            pMatriz(1) = pMatriz(0)
                        Else
                            ' Above it, half is exempt up to the cap. For example, 18 hours at 240
                            ' give 1080. Half is 540, which exceeds a cap of 500, so 500 is exempt
                            ' and 580 is taxable.
                            If pMatriz(0) / 2 <= wkMontoExento Then
                                pMatriz(1) = pMatriz(0) / 2
                                pMatriz(2) = pMatriz(0) / 2
                            Else
                                pMatriz(1) = wkMontoExento                  '	SALARIO CONTRARIO AL ANTERIOR
                                pMatriz(2) = pMatriz(0) - wkMontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return pMatriz
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Rest days worked are paid at twice the daily salary per day. The amount is split into exempt
    ''' and taxable parts by the same rule as double overtime.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim pMatriz(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim wkSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim wkMontoExento As Double = wkSalarioMinimo * 5 * nExentos
                        ' For example, 1 day at 240 gives 480. Half is 240, within a cap of 500,
                        ' so 240 is exempt and 240 is taxable.
                        pMatriz(0) = mTRABAJADOR.SueldoDiario * 2 * Dias                    '	DOBLE DE PAGO POR TRABAJAR EL DESCANSO
                        If mTRABAJADOR.SueldoDiario <= wkSalarioMinimo Then
                            pMatriz(1) = pMatriz(0)
                        Else
                            If pMatriz(0) / 2 <= wkMontoExento Then
                                pMatriz(1) = pMatriz(0) / 2
                                pMatriz(2) = pMatriz(0) / 2
                            Else
                                pMatriz(1) = wkMontoExento
                                pMatriz(2) = pMatriz(0) - wkMontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return pMatriz
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function
    ' FUNCION PARA CALCULOS DE FESTIVOS LABORADOS
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        ' Holidays worked are paid at twice the daily salary per day. Exemption follows the same
        ' minimum-wage rule as double overtime, but with a day-based factor.
        Dim pMatriz(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim wkSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The caller's nExentos is replaced by the number of days rounded up. For
                        ' example, 1.5 days gives a factor of 2 and 3 days gives 3.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim wkMontoExento As Double = wkSalarioMinimo * 5 * nExentos
                        pMatriz(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= wkSalarioMinimo Then            '	SALARIO NO MAYOR AL SM
                            pMatriz(1) = pMatriz(0)
                        Else
                            If pMatriz(0) / 2 <= wkMontoExento Then
                                pMatriz(1) = pMatriz(0) / 2
                                pMatriz(2) = pMatriz(0) / 2
                            Else
                                pMatriz(1) = wkMontoExento
                                pMatriz(2) = pMatriz(0) - wkMontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return pMatriz
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function


    ' 12		ANTICIPO SUELDO 
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1, Cap2 and Cap3 are Doubles used as conditions, so the first nonzero one
                ' becomes the Total. If all are zero, Total keeps its prior value.
                If .Item("12").Cap1 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' The advance is added to PGR1 and marked fully taxable, like the other captured
                ' concepts.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ' 13		GRATIFICACIONES
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule as concept 12: the first nonzero capture wins, otherwise Total keeps
                ' its prior value.
                If .Item("13").Cap1 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ' 13A		GRATIFICACION ESPECIAL
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule again for the special bonus: the first nonzero capture wins, and the
                ' Total is added to PGR1 with no exempt part.
                If .Item("13A").Cap1 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
End Class
