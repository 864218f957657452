' Computes earning concepts for one worker and period by reading captured inputs (Capturado, Cap1
' to Cap3) from a keyed concept collection and writing Total, Exento and Gravado back into the
' same entries. Most methods also add their Total onto the shared "PGR1" entry. The overtime
' method additionally feeds "EX10", "EX17" and "EX18" and then "EXEN". "DVIG" is shared state:
' p_01 reads it or overwrites it, and p_02 reads it and then increments it, so their relative
' order changes both results. The private helpers return a four-slot Double array of total, exempt
' and taxed amounts. Each method catches its own exceptions and shows them in a message box.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_UTIL
Imports LORVAVEX.ESPIRIT.MOD_ARCHIVOS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    'Percepciones
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SUELDO_ANTERIOR As Double
            Dim SUELDO_ACTUAL As Double

            Dim WTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim WConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim WPeriodo As CLS_PERIODO = mPERIODO

            ' With a captured entry, Cap1 is a day count paid at SueldoDiario, and it also
            ' replaces the "DVIG" total. Cap2 is taken as a direct amount only when Cap1 is zero.
            ' For example, SueldoDiario 300 with Cap1 7 gives Total 2100 and sets DVIG to 7.
            With WConceptos("01")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        WConceptos("DVIG").Total = .Cap1
                        .Total = WTrab.SueldoDiario * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' When the entry is not captured, Cap1 just mirrors the DVIG day count so the
                    ' entry still shows how many days were paid.
                    .Cap1 = WConceptos("DVIG").Total
                    ' If the worker had a movement inside the period, the days are split.
                    ' DiasMovimiento days are paid at the current SueldoDiario and the rest of
                    ' DVIG at SalarioAnterior. For example, DVIG 7, DiasMovimiento 3, SueldoDiario
                    ' 300 and SalarioAnterior 250 give 900 + 4 × 250 = 1900.
                    If WTrab.MovimientoEnPeriodoActual(WTrab, WPeriodo.FechaInicial, WPeriodo.FechaFinal) Then
                        SUELDO_ACTUAL = WTrab.SueldoDiario * WTrab.DiasMovimiento
                        SUELDO_ANTERIOR = WTrab.SalarioAnterior * (WConceptos("DVIG").Total - WTrab.DiasMovimiento)
                        .Total = SUELDO_ACTUAL + SUELDO_ANTERIOR
                    Else
                        .Total = WTrab.SueldoDiario * WConceptos("DVIG").Total
                    End If
                End If

                ' No part of this concept is exempt, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
                ' PGR1 is increased rather than assigned, so each call within one calculation adds
                ' this Total again.
                WConceptos("PGR1").Total = WConceptos("PGR1").Total + .Total

            End With
        Catch ex As Exception
            ' After an exception the function falls through without a return value, so it returns
            ' Nothing, and any fields already written keep their values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02" from the DVIG day count and then adds its own day count back into
    ''' DVIG. Anything that reads DVIG afterwards sees the enlarged figure.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'NUMERO DE CONCEPTO
            With mCONCEPTOS("02")
                'Se captura?
                If .Capturado Then
                    ' For captured input the first non-zero of Cap1, Cap2 and Cap3 becomes Total.
                    ' Only Cap1 is also added to DVIG. When all three are zero, Total is 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Total + .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    '---------------------------------------------------- CALCULO --------------------------------------------------
                    Dim nDVIG As Object = mCONCEPTOS("DVIG").Total
                    ' nDVIG is an Object, so the product is late-bound under Option Strict Off.
                    ' For example, DVIG 6 gives Cap1 of about 1.0, SueldoDiario 300 gives a Total
                    ' of about 300, and DVIG then becomes about 7.
                    .Cap1 = nDVIG * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    'Dias Pagados del Excedente
                    mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Total + .Cap1
                End If
            End With


            ' Like the other fixed concepts, "02" has no exempt part, so Gravado equals Total.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento



        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays concept "02P" as the "DPXP" day total times SueldoDiario, unless it is captured, in
    ''' which case Cap1 is the amount itself. For example, DPXP 5 and SueldoDiario 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'NUMERO DE CONCEPTO
            With mCONCEPTOS("02P")
                'Se captura?
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    '---------------------------------------------------- CALCULO --------------------------------------------------
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    ' Cap1 is set just above to the same DPXP count, so the entry records the days
                    ' it paid.
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

            End With


            mCONCEPTOS("02P").Exento = 0
            mCONCEPTOS("02P").Gravado = mCONCEPTOS("02P").Total - mCONCEPTOS("02P").Exento


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3 as the amount. For
    ''' example, Cap1 0 and Cap2 500 give Total 500. If all three are zero, Total keeps whatever
    ''' value it already had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured input is priced. The amount is Cap1 units times the global
    ''' gPARAMS02.CuartosExtras rate plus the Cap2 amount.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'NUMERO DE CONCEPTO
            With mCONCEPTOS

                'Se captura?
                If .Item("04").Capturado Then

                    ' For example, Cap1 4, a CuartosExtras rate of 50 and Cap2 20 give 4 × 50 + 20
                    ' = 220.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras + .Item("04").Cap2
                End If
                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works out the pending days held in "DPEND" and pays them as concept "05" at SueldoDiario.
    ''' The days come either from captured input or from a hire or rehire that fell in the previous
    ''' period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' DPEND is cleared first, so it ends at zero whenever neither branch below
                ' supplies a day count.
                .Item("DPEND").Total = 0

                'Se captura?
                If .Item("DPEND").Capturado Then

                    ' A captured Cap1 of zero sets nothing here, and concept 05 keeps whatever
                    ' Total it already held.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '--------------------------------------------- CALCULO ---------------------------------------------------
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                Else
                    'NUEVO INGRESO
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' This applies only when the worker had no earnings in the previous
                        ' period, the last movement code is "A" or "R", and the movement date lies
                        ' within the previous period's dates inclusive. VB's And/Or evaluate both
                        ' operands.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' up to the current period start, excluding the start day. For
                            ' example, a move on the 10th with a period starting on the 15th gives
                            ' 5 days, which is 1500 at a SueldoDiario of 300.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            '--------------------------------------------- CALCULO ---------------------------------------------------
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                End If

                ' Concept 05 is added to PGR1 even when no branch above set it, so its previous
                ' Total is carried in.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total

                'sin exento
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as p_03: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, which
    ''' is then added to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is taken as the amount. If the entry is not captured, its existing Total is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'NUMERO DE CONCEPTO
            With mCONCEPTOS

                'Se captura?
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07 for concept "08": Cap1 is the amount when captured, and the existing
    ''' Total is otherwise carried into PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'NUMERO DE CONCEPTO
            With mCONCEPTOS
                'Se captura?
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime hours, holiday days and rest days week by week. It splits each into exempt
    ''' and taxed parts through the private helpers and accumulates the results into concepts 10,
    ''' 11, 17 and 18, their exempt entries and PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection the function returns before any concept is touched,
        ' including the resets below.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            '--------------------------------OBTENER EL IMPORTE DE LAS HORAS EXTRA
            Dim rTimeExtra As CLS_TIEMPoEXTRA

            With mCONCEPTOS
                ' Only these three totals are reset. Concepts 17 and 18, the EX17 and EX18 totals
                ' and every Cap1 count are added onto whatever they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                'SUMAR TIEMPOS EXTRAS ANTES DE CALCULAR
                Dim _nSemanaant As Integer
                Dim _TimeExtras As New CLS_TIEMPoEXTRA_COLLECTION
                Dim _TimeExtra As CLS_TIEMPoEXTRA
                ' Rows are merged by week number only when consecutive rows share a week. A new
                ' entry is started each time Semana differs from the previous row's, and the week
                ' number as a string is the lookup key.
                For Each rTimeExtra In mCONCEPTOSHrs
                    If rTimeExtra.Semana <> _nSemanaant Then
                        _TimeExtra = New CLS_TIEMPoEXTRA
                        _TimeExtra.ClaveConcepto = rTimeExtra.Semana.ToString
                    Else
                        _TimeExtra = _TimeExtras(rTimeExtra.Semana.ToString)
                    End If
                    ' Every hour and day counter of the row is summed into the week entry, so
                    ' later pricing uses weekly totals instead of single rows.
                    With _TimeExtra
                        .DescansoActuales = .DescansoActuales + rTimeExtra.DescansoActuales
                        .DescansoAnteriores = .DescansoAnteriores + rTimeExtra.DescansoAnteriores
                        .DescansoTotal = .DescansoTotal + rTimeExtra.DescansoTotal

                        .FestivoActual = .FestivoActual + rTimeExtra.FestivoActual
                        .FestivoAnteriores = .FestivoAnteriores + rTimeExtra.FestivoAnteriores
                        .FestivoTotal = .FestivoTotal + rTimeExtra.FestivoTotal
                        .HorasExtraActuales = .HorasExtraActuales + rTimeExtra.HorasExtraActuales
                        .HorasExtraAnteriores = .HorasExtraAnteriores + rTimeExtra.HorasExtraAnteriores
                        .HorasExtraTotales = .HorasExtraTotales + rTimeExtra.HorasExtraTotales
                    End With
                    _TimeExtra.ClavePeriodo = rTimeExtra.ClavePeriodo
                    _TimeExtra.Semana = rTimeExtra.Semana
                    _TimeExtras.Add(_TimeExtra)
                    _nSemanaant = rTimeExtra.Semana
                Next

                Dim dHoras(), dHorasE(), dHorasT(), dMontosTtotales() As Double

                Dim ndespensa As Double
                Dim nDblDespensa As Double
                Dim nDblTrplDespensa As Double
                Dim nNumExentos As Integer
                Dim nValor As Double
                For Each rTimeExtra In _TimeExtras
                    ' nValor = 1 is passed to the helpers as the multiplier of the exempt cap.
                    nNumExentos = 9
                    nValor = 1
                    'Antes de calcular obtienes el total de hrs extras
                    With rTimeExtra
                        ' Per week, the first 9 current overtime hours count as double hours and
                        ' any excess counts as triple. For example, 12 hours become 9 double and 3
                        ' triple, while 7 hours become 7 double and 0 triple.
                        .HorasExtraDobles = .HorasExtraDobles + IIf(rTimeExtra.HorasExtraActuales >= 9, 9, rTimeExtra.HorasExtraActuales)
                        .HorasExtraTriples = .HorasExtraTriples + IIf(rTimeExtra.HorasExtraActuales >= 9, rTimeExtra.HorasExtraActuales - 9, 0)
                    End With

                    'Calcular solo los que se paguen en el periodo de lo contrario solo sacar el total de horas
                    If Not _TimeExtra.IsSemanaTrunca Then

                        ' Each helper result is read as slot 0 total, slot 1 exempt and slot 2
                        ' taxed. Only the taxed slot goes into PGR1, and the exempt slot goes into
                        ' EX10.
                        dHorasE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, rTimeExtra.HorasExtraDobles, 0, nValor)
                        'x MONTO TOTAL
                        .Item("10").Cap1 = .Item("10").Cap1 + rTimeExtra.HorasExtraDobles
                        .Item("10").Total = .Item("10").Total + dHorasE(0)
                        'x MONTO EXENTO
                        .Item("EX10").Total = .Item("EX10").Total + dHorasE(1)
                        'x GRAVADO
                        .Item("PGR1").Total = .Item("PGR1").Total + dHorasE(2)
                        ' Exento grows with each week, and Gravado is recomputed from the running
                        ' Total, so both stay consistent after every iteration.
                        .Item("10").Exento = .Item("10").Exento + dHorasE(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        ' The triple-hour helper leaves slot 1 at zero, so the whole triple amount
                        ' is taxed. That is why Exento is fixed at 0 just below.
                        dHorasT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, rTimeExtra.HorasExtraTriples)
                        'x MONTO TOTAL
                        .Item("11").Cap1 = .Item("11").Cap1 + rTimeExtra.HorasExtraTriples
                        .Item("11").Total = .Item("11").Total + dHorasT(0)
                        'x GRAVADO
                        .Item("PGR1").Total = .Item("PGR1").Total + dHorasT(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' Holiday days follow the same total, exempt and taxed split. The helper
                        ' replaces nValor with its own day-based multiplier.
                        dMontosTtotales = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, rTimeExtra.FestivoActual, 0, nValor)
                        'x MONTO TOTAL
                        .Item("17").Cap1 = .Item("17").Cap1 + rTimeExtra.FestivoActual
                        .Item("17").Total = .Item("17").Total + dMontosTtotales(0)
                        'x MONTO EXENTO
                        .Item("EX17").Total = .Item("EX17").Total + dMontosTtotales(1)
                        'x MONTO GRAVADO
                        .Item("PGR1").Total = .Item("PGR1").Total + dMontosTtotales(2)
                        .Item("17").Exento = .Item("17").Exento + dMontosTtotales(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                        '--------------------------------------Calculo del descanso concepto 18
                        dHoras = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, rTimeExtra.DescansoActuales, 0, nValor)
                        ' Rest days are priced at double the daily wage and split with a cap of
                        ' five minimum wages per nValor.
                        .Item("18").Cap1 = .Item("18").Cap1 + rTimeExtra.DescansoActuales
                        'x MONTO TOTAL
                        .Item("18").Total = .Item("18").Total + dHoras(0)

                        'x MONTO EXENTO
                        .Item("EX18").Total = .Item("EX18").Total + dHoras(1)
                        'x MONTO GRAVADO
                        .Item("PGR1").Total = .Item("PGR1").Total + dHoras(2)
                        .Item("18").Exento = .Item("18").Exento + dHoras(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If

                Next

                'x MONTO EXENTO
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                ' The three exempt totals are folded into EXEN once, after all weeks are
                ' processed, so EXEN gets the week-summed amounts.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, with the hourly rate taken as
    ''' SueldoDiario / 8. The whole amount is placed in the taxed slot. For example, SueldoDiario
    ''' 400 and 3 hours give 50 × 3 × 3 = 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' The array has four slots (0 to 3). With zero or negative hours all slots stay 0.
        Dim aObjeto(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    aObjeto(0) = (.SueldoDiario / 8) * 3 * Horas
                    aObjeto(2) = aObjeto(0)
                    aObjeto(2) = aObjeto(0)
                End If

            End With
            Return aObjeto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours as (SueldoDiario / 8) × 2 × Horas. It then splits the amount using the
    ''' minimum wage from GetSalarioMinimo_ and an exempt cap of five minimum wages times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim nSalMin, nExento As Double

        Dim aObjeto(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    nSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    nExento = nSalMin * 5 * nExentos
                    aObjeto(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' A worker earning at most the minimum wage has the whole amount exempt, and
                    ' slot 2 stays 0.
                    If .SueldoDiario <= nSalMin Then
                        aObjeto(1) = aObjeto(0)
                    Else
                        ' Otherwise half is exempt up to the cap. For example, SueldoDiario 400
                        ' and 9 hours give 900, and half is 450. A minimum wage of 200 gives a cap
                        ' of 1000, so 450 is exempt and 450 taxed. A minimum wage of 80 gives a
                        ' cap of 400, so 400 is exempt and 500 taxed.
                        If aObjeto(0) / 2 <= nExento Then
                            aObjeto(1) = aObjeto(0) / 2
                            aObjeto(2) = aObjeto(0) / 2
                        Else
                            aObjeto(1) = nExento
                            aObjeto(2) = aObjeto(0) - nExento

                        End If
                    End If
                End If
            End With
            Return aObjeto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day. It splits the amount with the same rule as
    ''' the double-hour helper: all exempt at or below the minimum wage, otherwise half exempt up to
    ''' nSalMin × 5 × nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()

        Dim nSalMin, nExento As Double

        Dim aObjeto(3) As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    nSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    nExento = nSalMin * 5 * nExentos
                    ' For example, SueldoDiario 300 and 2 days give 1200. With a minimum wage of
                    ' 200 and nExentos 1 the cap is 1000, so 600 is exempt and 600 taxed.
                    aObjeto(0) = (.SueldoDiario * 2 * Dias)


                    'caso de sueldo igual o menor que el sal min
                    If .SueldoDiario <= nSalMin Then
                        aObjeto(1) = aObjeto(0)
                    Else
                        'caso de sueldo mayor
                        If aObjeto(0) / 2 <= nExento Then
                            aObjeto(1) = aObjeto(0) / 2
                            aObjeto(2) = aObjeto(0) / 2
                        Else
                            aObjeto(1) = nExento
                            aObjeto(2) = aObjeto(0) - nExento

                        End If
                    End If
                End If
            End With
            Return aObjeto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at twice SueldoDiario per day. The exempt cap is five minimum wages per
    ''' started day, whatever nExentos the caller passed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()

        Dim nSalMin, nExento As Double

        Dim aObjeto(3) As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    nSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' A fractional day count is rounded up. For example, 1.5 days give 2 and 2
                    ' days stay 2. The Double is converted implicitly for Decimal.Truncate under
                    ' Option Strict Off.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    nExento = nSalMin * 5 * nExentos

                    ' For example, 1.5 days at SueldoDiario 300 give 900. With a minimum wage of
                    ' 200 the cap is 200 × 5 × 2 = 2000, so 450 is exempt and 450 taxed.
                    aObjeto(0) = (.SueldoDiario * 2 * Dias)


                    'caso de sueldo igual o menor que el sal min
                    If .SueldoDiario <= nSalMin Then
                        aObjeto(1) = aObjeto(0)
                    Else
                        'caso de sueldo mayor
                        If aObjeto(0) / 2 <= nExento Then
                            aObjeto(1) = aObjeto(0) / 2
                            aObjeto(2) = aObjeto(0) / 2
                        Else
                            aObjeto(1) = nExento
                            aObjeto(2) = aObjeto(0) - nExento

                        End If
                    End If
                End If
            End With
            Return aObjeto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is used as a condition, so under Option Strict Off any non-zero value counts as true.
    ''' That value is then read as a day count at SueldoDiario.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    '.1_ Capturando en el ANTICIPO_EMPRESA_ en pesos 
                    .Item("12").Total = .Item("12").Total + .Item("12").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                    '3_exento
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always recomputed from scratch as Cap1 days at SueldoDiario plus Cap2. For example,
    ''' Cap1 1, SueldoDiario 300 and Cap2 50 give 350.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    'aqui voy a capturar gratificaciones
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario + .Item("13").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same priority as p_03: the first non-zero of Cap1, Cap2 and Cap3 becomes Total. If
    ''' all are zero, the prior Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                'totales del neto
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try

    End Function

End Class
