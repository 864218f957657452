' Calculates payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by codes such as "01", "DVIG" and "PGR1". Each p_ method handles one
' concept. When the concept was captured by hand, the first nonzero of Cap1, Cap2 and Cap3 wins.
' Otherwise the amount comes from a day counter held in another concept, times SueldoDiario. Day
' counters must be filled before these methods run, and the PGR1 and EXEN accumulators are added
' onto rather than reset. Overtime is grouped by week and priced through the private SUB_ helpers,
' and errors are shown in a message box rather than thrown.
Imports System.Windows.Forms

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 01 (salary). A captured Cap1 is a day count: it is copied into DVIG and
    ''' multiplied by SueldoDiario. Otherwise a nonzero Cap2 is taken as the amount in pesos. When
    ''' not captured, the DVIG days are priced, split across a salary change if the worker had a
    ''' movement in this period. Nothing is returned; the result lives in the collection.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS ' es lo mismo 

                    Dim miPeriodo As CLS_PERIODO = mPERIODO
                    'Modified 12/02/2008

                    If mCONCEPTOS("01").Capturado Then
                        'CONCEPTO CAPTURADO
                        If mCONCEPTOS("01").Cap1 <> 0 Then

                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("01").Cap1

                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1

                        ElseIf mCONCEPTOS("01").Cap2 <> 0 Then ' el concepto fue capturado en $Pesos
                            mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                        Else
                            mCONCEPTOS("01").Total = 0
                        End If
                    Else ' CALCULADO POR EL PROGRAMA
                        ' Cap1 mirrors the DVIG day count here, the reverse of the captured case,
                        ' where Cap1 is written into DVIG.
                        mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total

                        ' When a movement falls inside the period bounds, DiasMovimiento is read
                        ' below as the days paid at the current SueldoDiario.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, miPeriodo.FechaInicial, miPeriodo.FechaFinal) Then
                            '.eI, 15/10/2017.
                            Dim mImporteDias As Double
                            Dim mImporteSBC As Double

                            mImporteDias = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                            ' The remaining DVIG days are paid at SalarioAnterior. Example: DVIG
                            ' 15, DiasMovimiento 5, SueldoDiario 300 and SalarioAnterior 250 give
                            ' 1500 + 250 × 10 = 4000.
                            mImporteSBC = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - mTRABAJADOR.DiasMovimiento)

                            mCONCEPTOS("01").Total = mImporteDias + mImporteSBC 'SOLO COBRA LOS DIAS TRABAJADOS (entre df(fecha de movimiento y Fecha Calculo)
                            '.eF, 15/10/2017.
                        Else
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVIG").Total ' aqui
                        End If
                    End If
                    ' Salary is fully taxable: Exento is forced to 0, so Gravado equals Total.
                    mCONCEPTOS("01").Exento = 0
                    mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento

                    ' PGR1 is an accumulator, so each call adds this salary onto whatever it
                    ' already holds.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("01").Total
                End With
            End With
        Catch err As Exception
            ' The exception is shown and swallowed, so any concepts written before the failure
            ' keep their new values.
            MessageBox.Show("p_01_SUELDO_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02 has no computed branch. When it is not captured, its Total is left as found and
    ''' only Exento and Gravado are refreshed. Captured Cap1, Cap2 and Cap3 are all taken directly
    ''' as amounts, and the first nonzero wins.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("02") ' Septimo Dia
                If .Capturado Then
                    'CONCEPTO CAPTURADO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_02_SeptimoDia : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P: a captured Cap1 is used as the amount itself. Otherwise the DPXP day count is
    ''' copied into Cap1 and priced at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P") ' Permiso Paternidad
                If .Capturado Then
                    'CONCEPTO CAPTURADO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else ' CALCULADO POR EL PROGRAMA
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 03: a captured Cap1 is a day count that also overwrites DPEND, while Cap2 or Cap3
    ''' are amounts. When computed, DPEND is recalculated only for a worker with no previous-period
    ''' earnings whose last movement was A or R and fell inside the previous period. In every other
    ''' case the DPEND already present is priced as it is.
    ''' </summary>
    Public Function p_03_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS("03") ' Dias Pendientes
                If .Capturado Then
                    'CONCEPTO CAPTURADO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DPEND").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else ' CALCULADO POR EL PROGRAMA
                    ' And and Or here don't short-circuit, so every test is evaluated.
                    ' PercPeriodoAnt must be exactly 0 for the date rule to apply.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then 'Si el trabajador tiene percepciones det periodo anterior, no se toma en cuenta la fecha de ultimo movimiento.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Counts the days from the last movement to the start of this period;
                            ' with DayOfYear, DateDiff counts calendar days just as
                            ' DateInterval.Day does. Example: a movement on the 10th and a period
                            ' starting the 16th give 6. A zero or negative difference becomes 0.
                            mCONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If mCONCEPTOS("DPEND").Total > 0 Then
                                mCONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            Else
                                mCONCEPTOS("DPEND").Total = 0
                            End If
                            .Cap1 = mCONCEPTOS("DPEND").Total
                            .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Cap1 = mCONCEPTOS("DPEND").Total
                            .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DPEND").Total
                        .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch err As Exception
            MessageBox.Show("p_06_Faltas : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 04: a captured Cap1 is a quantity multiplied by the CuartosExtras value of
    ''' gPARAMS02, while Cap2 and Cap3 are amounts. There is no computed branch, so an uncaptured
    ''' Total is left unchanged.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("04")
                If .Capturado Then
                    'CONCEPTO CAPTURADO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * gPARAMS02.CuartosExtras 'La formula original de este concepto esta diferente
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_04_CuartosExtras : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06 sets the pattern the following methods share. A captured Cap1 is a day count
    ''' written back into its day counter (DAUS here) and priced at SueldoDiario, and Cap2 or Cap3
    ''' are amounts. When not captured, the counter's days are copied to Cap1 and priced. Exento is
    ''' 0 in every branch.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("06")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DAUS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DAUS").Total
                    .Total = mCONCEPTOS("DAUS").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_06_Faltas : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_06_Faltas, with DIPE as the day counter for concept 06A.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("06A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIPE").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIPE").Total
                    .Total = mCONCEPTOS("DIPE").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_06A_PermisoSinGoce : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, with DICG as the day counter for concept 06B.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("06B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DICG").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DICG").Total
                    .Total = mCONCEPTOS("DICG").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 02B, with DINCAP as its day counter. The computed branch copies DINCAP into
    ''' Cap1 first and then prices Cap1, which gives the same product.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0

                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07A, with DINCS as its day counter, in the same captured-or-computed pattern.
    ''' </summary>
    Public Function p_07A_IncapacidadGeneralSub(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("07A")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCS").Total
                    .Total = mCONCEPTOS("DINCS").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0

                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_07A_IncapacidadGeneralSub : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02C, with DIASM as its day counter, in the same pattern.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("02C")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0

                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02D, with DIAST as its day counter, in the same pattern.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("02D")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total

                .Exento = 0

                .Gravado = .Total - .Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime from the time-extra entries. It first sums each week's entries into one
    ''' record, then splits each week's current hours into doubles and triples and prices doubles,
    ''' triples, holidays and rest days through the SUB_ helpers. Amounts go to 10, 11, 17 and 18,
    ''' exempt parts to EX10, EX17 and EX18, and taxable parts to PGR1. It is Overridable, so a
    ''' derived class can replace it.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mCONCEPTOS

                ' Only these three Totals are zeroed. The Cap1 values, concepts 17, 18, EX17,
                ' EX18, EXEN and PGR1 are all added onto what they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                Dim nSemana As Integer
                Dim wt As CLS_TIEMPoEXTRA
                Dim ts As CLS_TIEMPoEXTRA
                Dim tsCollection As New CLS_TIEMPoEXTRA_COLLECTION
                For Each wt In mCONCEPTOSHrs
                    ' Entries are grouped by runs of equal Semana: a new accumulator starts
                    ' whenever Semana differs from the previous entry's, so one week's entries
                    ' must arrive next to each other. nSemana starts at 0.
                    If wt.Semana <> nSemana Then
                        ts = New CLS_TIEMPoEXTRA
                        ' The week number as text becomes the key that Item later uses to fetch
                        ' this accumulator for the next entry of the same week.
                        ts.ClaveConcepto = wt.Semana.ToString ' original semansEn el MODULO
                    Else
                        ts = tsCollection.Item(wt.Semana.ToString)
                    End If

                    With ts
                        .DescansoActuales += wt.DescansoActuales
                        .DescansoAnteriores += wt.DescansoAnteriores
                        .DescansoTotal += wt.DescansoTotal
                        .FestivoActual += wt.FestivoActual
                        .FestivoAnteriores += wt.FestivoAnteriores
                        .FestivoTotal += wt.FestivoTotal
                        .HorasExtraActuales += wt.HorasExtraActuales
                        .HorasExtraAnteriores += wt.HorasExtraAnteriores
                        .HorasExtraTotales += wt.HorasExtraTotales
                    End With

                    ts.ClavePeriodo = wt.ClavePeriodo
                    ts.Semana = wt.Semana

                    tsCollection.Add(ts)

                    nSemana = wt.Semana

                Next

                For Each wt In tsCollection
                    Dim nHorasDobles As Integer = 9
                    Dim nFactor As Double = 1

                    ' Up to 9 current hours per week are doubles and the rest are triples.
                    ' Example: 12 hours give 9 doubles and 3 triples, and 7 hours give 7 and 0.
                    wt.HorasExtraDobles += IIf(wt.HorasExtraActuales >= 9, 9, wt.HorasExtraActuales)
                    wt.HorasExtraTriples += IIf(wt.HorasExtraActuales >= 9, wt.HorasExtraActuales - 9, 0)

                    ' A truncated week keeps its double/triple split but adds no amounts to any
                    ' concept.
                    If Not wt.IsSemanaTrunca Then


                        ' nFactor is 1, so the doubles' exempt cap is 5 × the value from
                        ' GetSalarioMinimo_. In the result, index 0 is the paid amount, 1 the
                        ' exempt part and 2 the taxable part.
                        Dim Montos01() As Double


                        'Horas Extras Dobles
                        Montos01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wt.HorasExtraDobles, 0, nFactor)

                        .Item("10").Cap1 += wt.HorasExtraDobles
                        .Item("10").Total += Montos01(0)
                        .Item("EX10").Total += Montos01(1)
                        .Item("PGR1").Total += Montos01(2)
                        ' Exento of 10 accumulates week by week, so Gravado is recomputed from the
                        ' running totals after each week.
                        .Item("10").Exento += Montos01(1)

                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        'Horas Extras  Triples

                        Dim Montos03() As Double


                        ' Triples get no exemption: the helper returns the paid amount in index 0
                        ' and the same figure as taxable in index 2, and Exento of 11 is forced to
                        ' 0.
                        Montos03 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wt.HorasExtraTriples)

                        .Item("11").Cap1 += wt.HorasExtraTriples
                        .Item("11").Total += Montos03(0)
                        .Item("PGR1").Total += Montos03(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        'Forzando que todos los montos sean GRAVADOS
                        'El Exento se acumula dentro de las Horas Extras Dobles

                        'MONTOS FESTIVOS

                        Dim MontosFestivo() As Double
                        ' Holidays are priced from the FestivoActual count, and the SUB_FESTIVO_
                        ' result is read with the same paid, exempt and taxable index layout.
                        MontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wt.FestivoActual, 0, nFactor)

                        .Item("17").Cap1 += wt.FestivoActual
                        .Item("17").Total += MontosFestivo(0)
                        .Item("EX17").Total += MontosFestivo(1)
                        .Item("PGR1").Total += MontosFestivo(2)
                        .Item("17").Exento += MontosFestivo(1)

                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                        'MONTOS DESCANSO
                        Dim MontosDescanso() As Double
                        ' Rest days use DescansoActuales with MontoAnterior 0, so each week's
                        ' exempt share is capped on its own.
                        MontosDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wt.DescansoActuales, 0, nFactor)

                        .Item("18").Cap1 += wt.DescansoActuales
                        .Item("18").Total += MontosDescanso(0)
                        .Item("EX18").Total += MontosDescanso(1)
                        .Item("PGR1").Total += MontosDescanso(2)
                        .Item("18").Exento += MontosDescanso(1)

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End If
                Next

                ' After all weeks, the three exempt concepts are added to EXEN. EX17 and EX18
                ' aren't zeroed at the start, so they also bring whatever they held on entry.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With 'End de With mCONCEPTOS
        Catch err As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 per hour, times 3. Example: SueldoDiario 400 and 3
    ''' hours give 50 × 3 × 3 = 450. Index 2 (taxable) gets the full amount, index 1 (exempt) stays
    ''' 0, and the array has four slots, 0 to 3.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim RESULTO(3) As Double
        '(Sueldo / 8) * 3h / pagado // 5 / 3 ==>exento
        Try
            With mTRABAJADOR
                RESULTO(0) = (.SueldoDiario / 8) * 3 * Horas 'LAS HORAS EXTRAS PAGADAS, CON SU IGUALADA
                RESULTO(2) = RESULTO(0)
                RESULTO(2) = RESULTO(0)
            End With
            Return RESULTO
        Catch err As Exception
            ' After the message the function falls through and returns Nothing, so the caller's
            ' indexing then throws inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 × 2 per hour and splits the pay into exempt (index
    ''' 1) and taxable (index 2). At most half the pay, and no more than a cap of 5 × the
    ''' GetSalarioMinimo_ value × nExentos, can be exempt. Example: SueldoDiario 400 and 9 hours
    ''' give 900; with a value of 200 the cap is 1000, and half of 900 is 450, so 450 is exempt and
    ''' 450 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim RESULTO(3) As Double
        Dim nExento As Double
        Dim nExentoTotal As Double
        'Horas Extras Dobles 2 vs 9686.9 vs 867516 vs 86751.6
        'Cebso / 8 * 2h / exento
        Try

            With mTRABAJADOR
                nExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                nExentoTotal = nExento * 5 * nExentos
                RESULTO(0) = (.SueldoDiario / 8) * 2 * Horas 'LAS HORAS EXTRAS PAGADAS, CON SU IGUALADA

                ' When SueldoDiario doesn't exceed the GetSalarioMinimo_ value, the whole amount
                ' is exempt and nothing is taxable.
                If .SueldoDiario <= nExento Then
                    RESULTO(1) = RESULTO(0)
                ElseIf (RESULTO(0) / 2) <= nExentoTotal Then
                    RESULTO(1) = (RESULTO(0) / 2)
                    RESULTO(2) = (RESULTO(0) / 2)
                Else
                    RESULTO(1) = nExentoTotal
                    RESULTO(2) = (RESULTO(0) - nExentoTotal)
                End If
            End With
            Return RESULTO
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at SueldoDiario × 2 per day and splits them like the doubles helper, except
    ''' that MontoAnterior, an exempt amount already used, counts against the cap. Example:
    ''' SueldoDiario 400 and 1 day give 800. With a cap of 1000 and MontoAnterior 700, 400 + 700
    ''' exceeds the cap, so 300 is exempt and 800 − 1000 + 700 = 500 is taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim RESULTO(3) As Double
        Dim nExento As Double
        Dim nExentoTotal As Double
        Try
            With mTRABAJADOR
                nExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                nExentoTotal = nExento * 5 * nExentos
                RESULTO(0) = .SueldoDiario * 2 * Dias 'LOS DIAS PAGADOS, CON SU IGUALADA

                ' At or below the GetSalarioMinimo_ value everything is exempt and the taxable
                ' slot stays 0.
                If .SueldoDiario <= nExento Then 'estas sumando 4 veces el sueldo diario ( jubiliados )
                    RESULTO(1) = RESULTO(0)
                ElseIf ((RESULTO(0) / 2) + MontoAnterior) <= nExentoTotal Then
                    RESULTO(1) = (RESULTO(0) / 2)
                    RESULTO(2) = (RESULTO(0) / 2)
                Else
                    RESULTO(1) = nExentoTotal - MontoAnterior
                    RESULTO(2) = (RESULTO(0) - nExentoTotal) + MontoAnterior
                End If
            End With
            Return RESULTO
        Catch err As Exception
            ' As in the other helpers, a failure returns Nothing after the message is shown.
            MessageBox.Show("SUB_DESCANSO_( : " & err.Message)
        End Try
    End Function

End Class
