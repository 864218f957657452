' Payroll formulas that fill a concept collection keyed by string codes: each public p_ routine
' reads the worker's wage and its own captured inputs (Capturado, Cap1, Cap2, Cap3) and writes
' Cap1, Total, Exento and Gravado on its concept. Most of them also add their Total into the
' "PGR1" running sum. Day counts are passed between routines through the "DVIG", "DPXP" and
' "DPEND" concepts, so p_01 and p_02 depend on each other's order. p_10 first folds the overtime
' rows into one summary record. It then asks the private SUB_ helpers for four-slot arrays: slot 0
' is the amount paid, slot 1 the exempt part and slot 2 the taxable part. Any exception is shown
' in a MessageBox rather than rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES


Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the base salary into concept "01" using one of three sources: captured days times
    ''' SueldoDiario, a captured amount, or a mode-driven default. Example: Cap1 = 15 and
    ''' SueldoDiario = 200 give DVIG = 15 and Total = 3000.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured input wins over the operation mode; Cap1 is read as days and Cap2
                    ' as a fixed amount, and Cap1 is checked first.
                    If .Item("01").Capturado Then
                        If (.Item("01").Cap1 <> 0) Then
                            ' Publishing the captured days in DVIG lets p_02 later derive the
                            ' seventh-day share from them.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ElseIf (Mid$(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                        ' Mode "A" takes the day count from DVIG, which must already be filled
                        ' before this runs, and mirrors it into Cap1 so the days appear on the
                        ' concept.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    ElseIf (Mid$(gPARAMS02.Modo_Operacion, 1, 1) = "C") Then
                        ' Mode "C" pays the monthly salary as is, with no day count.
                        .Item("01").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' The salary is treated as fully taxable, so Gravado always equals Total here.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated with +=, so it must be reset by the caller before the
                    ' concepts of a run are added into it.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day payment into concept "02" and extends DVIG by the days it pays. If
    ''' this runs before p_01 in mode "A", p_01 would pay the extra sixth as well.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    '>>> Por días
                    If (.Cap1 <> 0) Then
                        ' Captured days are added to DVIG so later readers of the day count
                        ' include them. Captured amounts in Cap2 or Cap3 add nothing to DVIG.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        '>>> Por Monto Quincenal
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                        '>>> Por Monto Semanal
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input one extra day is granted per six worked. Example:
                    ' DVIG = 6 gives Cap1 ≈ 1.0 (the factor is slightly above 1/6). Total is then
                    ' about 1 × SueldoDiario, and DVIG becomes about 7.
                    Dim aux As Object = mCONCEPTOS.Item("DVIG").Total
                    .Cap1 = aux * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' DVIG is updated after Cap1 is computed from it, so the new days never feed
                    ' back into their own calculation.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If

                ' Unlike p_01, this concept is not added to PGR1 here.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept "02P" from the paternity-leave days held in DPXP, unless a value was captured.
    ''' The result is not added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    '>>> Por días
                    If (.Cap1 <> 0) Then
                        ' A captured Cap1 becomes Total directly, without multiplying by
                        ' SueldoDiario.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: DPXP = 5 and SueldoDiario = 300 give Cap1 = 5 and Total = 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero captured value among Cap1, Cap2 and Cap3 as the annual bonus. If
    ''' all three are zero, Total keeps its previous value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If (.Item("03").Cap1 <> 0) Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf (.Item("03").Cap2 <> 0) Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf (.Item("03").Cap3 <> 0) Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' The bonus enters PGR1 before Exento and Gravado are set; the order does not
                ' matter here because PGR1 only uses Total.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays extra rooms as a captured count times the per-room rate in gPARAMS02.CuartosExtras.
    ''' Example: Cap1 = 3 with a rate of 50 gives 150.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If (.Item("04").Cap1 <> 0) Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                ' This addition runs even when nothing was captured, so any Total left on "04" is
                ' counted in PGR1.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the pending days from the previous period into concept "05", using either captured days
    ''' or days derived from the worker's last hire or rehire movement.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' DPEND is cleared on every run, but "05" is not. If neither branch assigns it,
                ' its prior Total is what reaches PGR1.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    If (.Item("DPEND").Cap1 <> 0) Then
                        ' The captured day count is copied to DPEND and to "05".Cap1, then priced
                        ' at SueldoDiario.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0) And ((mTRABAJADOR.UltimoMovimiento = "A") Or (mTRABAJADOR.UltimoMovimiento = "R")) Then
                    ' The derived case applies only when the worker had no perceptions last period
                    ' and the last movement falls inside that period's date range.
                    If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' Counts the calendar days from the movement date to the start of the
                        ' current period. Example: a movement on the 10th and a period starting on
                        ' the 16th give 6 days, so "05" = 6 × SueldoDiario.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday)
                        ' A movement dated after the period start would give a negative count, so
                        ' it is clamped to 0 days.
                        If (.Item("DPEND").Total < 0) Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' The pending-days amount is added to PGR1 whichever branch ran.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero captured value among Cap1, Cap2 and Cap3 as the commission amount.
    ''' If all are zero, the earlier Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If (.Item("06").Cap1 <> 0) Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf (.Item("06").Cap2 <> 0) Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf (.Item("06").Cap3 <> 0) Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Summarises the overtime rows, then pays double hours ("10"), triple hours ("11"), holidays
    ''' ("17") and rest days ("18") through the SUB_ helpers. Exempt parts go to EX10, EX17 and EX18
    ''' and finally into EXEN. Taxable parts are added to PGR1.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no overtime rows nothing is reset or computed, and the concepts keep their previous
        ' values.
        If (mCONCEPTOSHrs Is Nothing) Then
            Exit Function
        End If

        Try
            With mCONCEPTOS
                ' Only these Totals are zeroed. Cap1, Exento and the "17" and "18" totals are
                ' updated with +=, so they build on whatever values they already held.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                ' aCAP is a scratch summary record. Its Total property is borrowed as a
                ' week-change counter and cleared again afterwards.
                Dim aCAP As New CLS_TIEMPoEXTRA

                '>>> Calculamos el resumen de las horas extras
                Dim cHE As CLS_TIEMPoEXTRA
                ' Marks the first row so the week-change count does not treat the starting week as
                ' a change.
                Dim Primero As Boolean = True
                For Each cHE In mCONCEPTOSHrs
                    With cHE
                        With aCAP
                            .DescansoActuales += cHE.DescansoActuales
                            .DescansoAnteriores += cHE.DescansoAnteriores
                            .DescansoTotal += cHE.DescansoTotal

                            .FestivoActual += cHE.FestivoActual
                            .FestivoAnteriores += cHE.FestivoAnteriores
                            .FestivoTotal += cHE.FestivoTotal

                            .HorasExtraActuales += cHE.HorasExtraActuales
                            .HorasExtraAnteriores += cHE.HorasExtraAnteriores
                            .HorasExtraTotales += cHE.HorasExtraTotales

                            ' ClavePeriodo keeps the value from the last row only; all hour fields
                            ' are sums over every row.
                            .ClavePeriodo = cHE.ClavePeriodo
                            ' Counts how often the week changes between rows. The first row
                            ' only sets the starting week and adds nothing. The count only feeds
                            ' SemanasTruncas below.
                            .Total += IIf(Not Primero And .Semana <> cHE.Semana, 1, 0)
                            .Semana = cHE.Semana
                            Primero = False
                        End With
                    End With
                Next

                '>>> Consideramos valores predeterminados
                Dim Pagado As Double = 0
                Dim MontoAnterior As Double
                Dim MontoPorIsr As Double
                Dim aHOR As Double()
                Dim aFES(3) As Double
                Dim Exentos As Integer = 18      '>>> 18 Horas dobles exentas
                ' SemanasTruncas is 2 when the rows span more than one week, otherwise 1. Example:
                ' rows in weeks 10, 10 and 11 give one change, so the value is 2. It is passed to
                ' the helpers as their nExentos multiplier for the exemption cap.
                Dim SemanasTruncas As Double = IIf(aCAP.Total > 0, 2, 1)
                aCAP.Total = 0      '>>> Ya no se utiliza la propiedad Total , la cual se reinicia a 0 con el fin de ocupar este concepto 

                ' The split selects which hour fields are paid: the current ones ("Actuales",
                ' "FestivoActual") or the earlier ones ("Anteriores").
                If Not aCAP.IsSemanaTrunca Then

                    '>>> Consideramos que las horas extras actuales son las horas extras en base al sueldo, cuando el mes está equilibrado y sin semanas truncas
                    If aCAP.HorasExtraActuales > Exentos Then
                        '>>> Horas extras Dobles HORAS_EXTRAS
                        Dim HrsDobles As Double = Exentos
                        ' Above 18 hours, the first 18 are paid double. Example: 20 current hours
                        ' give 18 double and 2 triple.
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, 0, SemanasTruncas)
                        .Item("10").Cap1 += HrsDobles
                        .Item("10").Total += aHOR(0)
                        .Item("EX10").Total += aHOR(1)
                        .Item("PGR1").Total += aHOR(2)
                        .Item("10").Exento += aHOR(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '>>> Horas extras Triples HORAS_TRIPLES
                        Dim HrsTriples As Double = aCAP.HorasExtraActuales - Exentos
                        ' A captured "11".Cap1 overrides the derived triple-hour count.
                        If .Item("11").Cap1 <> 0 Then HrsTriples = .Item("11").Cap1
                        Dim aHOT As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HrsTriples)
                        .Item("11").Cap1 = HrsTriples
                        .Item("11").Total += aHOT(0)
                        .Item("PGR1").Total += aHOT(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        '>>> Horas extras Dobles HORAS_EXTRAS
                        Dim HrsDobles As Double = aCAP.HorasExtraActuales
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, 0, SemanasTruncas)
                        .Item("10").Cap1 += HrsDobles
                        .Item("10").Total += aHOR(0)
                        .Item("EX10").Total += aHOR(1)
                        .Item("PGR1").Total += aHOR(2)
                        .Item("10").Exento += aHOR(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '>>> Horas extras Triples HORAS_TRIPLES
                        If .Item("11").Cap1 <> 0 Then
                            ' At 18 hours or fewer, triple hours are paid only if they were
                            ' captured in "11".Cap1.
                            Dim HrsTriples As Double = .Item("11").Cap1
                            Dim aHOT As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HrsTriples)
                            .Item("11").Cap1 = HrsTriples
                            .Item("11").Total += aHOT(0)
                            .Item("PGR1").Total += aHOT(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    ' A captured Cap2 fixes the holiday Total, but the exempt part is still
                    ' computed from the current holiday hours and added to EX17.
                    If .Item("17").Cap2 <> 0 Then
                        Dim HrsFestivo As Double = aCAP.FestivoActual
                        ' aHOR(1), the exempt amount from double hours, is passed as
                        ' MontoAnterior.
                        aFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HrsFestivo, aHOR(1), SemanasTruncas)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += aFES(1)
                        .Item("PGR1").Total += aFES(2)
                        .Item("17").Exento += aFES(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        '>>> Días Festivos
                        Dim HrsFestivo As Double = aCAP.FestivoActual
                        ' Example: 1.5 holiday days with SueldoDiario 400 give aFES(0) = 1200, and
                        ' the exemption cap counts 2 days.
                        aFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HrsFestivo, aHOR(1), SemanasTruncas)
                        .Item("17").Cap1 += HrsFestivo
                        .Item("17").Total += aFES(0)
                        .Item("EX17").Total += aFES(1)
                        .Item("PGR1").Total += aFES(2)
                        .Item("17").Exento += aFES(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                    '>>> Descansos
                    Dim HrsDescanso As Double = aCAP.DescansoActuales
                    ' The rest-day exemption cap is reduced by what double hours and holidays
                    ' already exempted, so the three share one cap.
                    Dim aDES As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HrsDescanso, aHOR(1) + aFES(1), SemanasTruncas)
                    .Item("18").Cap1 += HrsDescanso
                    .Item("18").Total += aDES(0)
                    .Item("EX18").Total += aDES(1)
                    .Item("PGR1").Total += aDES(2)
                    .Item("18").Exento += aDES(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    '>>> Consideramos que las horas extras son de Semanas Truncas
                    If aCAP.HorasExtraAnteriores > Exentos Then
                        '>>> Horas extras Dobles HORAS_EXTRAS
                        Dim HrsDobles As Double = Exentos
                        ' Each earlier-week helper is called twice. The first result is kept in
                        ' Pagado, MontoAnterior and MontoPorIsr, and only the second call's array
                        ' is posted.
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, 0, SemanasTruncas)
                        Pagado = aHOR(0)
                        MontoAnterior = aHOR(1)
                        MontoPorIsr = aHOR(2)
                        ' The second call passes the exempt amount from the first call as
                        ' MontoAnterior.
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, MontoAnterior, SemanasTruncas)
                        .Item("10").Cap1 += HrsDobles
                        .Item("10").Total += aHOR(0)
                        .Item("EX10").Total += aHOR(1)
                        .Item("PGR1").Total += aHOR(2)
                        .Item("10").Exento += aHOR(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        '>>> Horas extras Triples 
                        Dim HrsTriples As Double = aCAP.HorasExtraAnteriores - Exentos
                        ' Above 18 earlier hours, the remainder is always paid triple. A captured
                        ' "11".Cap1 is not consulted here; it is overwritten with the computed
                        ' count.
                        Dim aHOT As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HrsTriples)
                        Pagado = aHOT(0)
                        MontoAnterior = aHOT(1)
                        MontoPorIsr = aHOT(2)
                        .Item("11").Cap1 = HrsTriples
                        .Item("11").Total += aHOT(0)
                        .Item("PGR1").Total += aHOT(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        '>>> Horas extras Dobles HORAS_EXTRAS
                        Dim HrsDobles As Double = aCAP.HorasExtraAnteriores
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, 0, SemanasTruncas)
                        Pagado = aHOR(0)
                        MontoAnterior = aHOR(1)
                        MontoPorIsr = aHOR(2)
                        aHOR = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HrsDobles, MontoAnterior, SemanasTruncas)
                        .Item("10").Cap1 += HrsDobles
                        .Item("10").Total += aHOR(0)
                        .Item("EX10").Total += aHOR(1)
                        .Item("PGR1").Total += aHOR(2)
                        .Item("10").Exento += aHOR(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                    ' When Cap2 is captured here, no holiday helper runs, so aFES keeps its
                    ' initial zeros. The rest-day cap then only subtracts aHOR(1).
                    If .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        '>>> Días Festivos
                        Dim HrsFestivo As Double = aCAP.FestivoAnteriores
                        aFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HrsFestivo, aHOR(1), SemanasTruncas)
                        Pagado = aFES(0)
                        MontoAnterior = aFES(1)
                        MontoPorIsr = aFES(2)
                        ' The second holiday call passes the first call's paid amount (Pagado) as
                        ' MontoAnterior, not its exempt amount.
                        aFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HrsFestivo, Pagado, SemanasTruncas)
                        .Item("17").Cap1 += HrsFestivo
                        .Item("17").Total += aFES(0)
                        .Item("EX17").Total += aFES(1)
                        .Item("PGR1").Total += aFES(2)
                        .Item("17").Exento += aFES(1)
                    End If
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    '>>> Descansos
                    Dim HrsDescanso As Double = aCAP.DescansoAnteriores
                    ' The first rest-day call subtracts both earlier exemptions from the cap.
                    Dim aDES As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HrsDescanso, aHOR(1) + aFES(1), SemanasTruncas)
                    Pagado = aDES(0)
                    MontoAnterior = aDES(1)
                    MontoPorIsr = aDES(2)
                    ' The second call subtracts the first call's paid amount (Pagado), and this
                    ' second result is what gets posted.
                    aDES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HrsDescanso, Pagado, SemanasTruncas)
                    .Item("18").Cap1 += HrsDescanso
                    .Item("18").Total += aDES(0)
                    .Item("EX18").Total += aDES(1)
                    .Item("PGR1").Total += aDES(2)
                    .Item("18").Exento += aDES(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End If

                ' EXEN receives the three exempt totals. EX17 and EX18 were not zeroed at the
                ' start, so any earlier values they held are included.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at one eighth of the daily wage times 3. The result has no exemption:
    ''' slot 1 stays 0 and slot 2 equals slot 0. Example: SueldoDiario 400 and 2 hours give 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim aRES(3) As Double


        Try
            With mTRABAJADOR
                If (Horas > 0) Then
                    ' Zero or negative hours leave all slots at 0. On an exception the function
                    ' returns Nothing, and the caller's indexing then fails inside its own
                    ' handler.
                    aRES(0) = (.SueldoDiario / 8) * 3 * Horas
                    aRES(2) = aRES(0)

                    aRES(2) = aRES(0)
                End If
            End With
            Return aRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours and splits them into exempt and taxable parts against a cap of SMInt × 5
    ''' × nExentos, with SMInt taken from GetSalarioMinimo_.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim aRES(3) As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If (Horas > 0) Then
                        '>>>>>>>> Obtenemos el Salario Mínimo del Trabajador
                        Dim SMInt As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: SMInt 250 and nExentos 1 give a cap of 1250; nExentos 2 gives
                        ' 2500.
                        Dim ExentoHrs As Double = SMInt * 5 * nExentos

                        ' Example: SueldoDiario 400 and 18 hours give 50 × 2 × 18 = 1800.
                        aRES(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' Three cases apply. At or below SMInt everything is exempt and slot 2
                        ' stays 0. Otherwise half is exempt if that half fits under the cap;
                        ' example: a half of 900 against a cap of 1250 gives 900 exempt and 900
                        ' taxable. Beyond that, only the cap is exempt.
                        If mTRABAJADOR.SueldoDiario <= SMInt Then
                            '>>>>>>>> Si el trabajador gana o hasta 1 SM de UMF, todas las horas extras son libres y no se gravan
                            aRES(1) = aRES(0)
                        ElseIf aRES(0) / 2 <= ExentoHrs Then
                            aRES(1) = aRES(0) / 2
                            aRES(2) = aRES(0) / 2
                        Else
                            aRES(1) = ExentoHrs
                            aRES(2) = aRES(0) - ExentoHrs
                        End If
                    End If
                End With
            End With
            Return aRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day and splits them like the double-hour helper.
    ''' The cap is reduced by MontoAnterior and never drops below 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim aRES(3) As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If (Dias > 0) Then
                        '>>>>>>>> Obtenemos el Salario Mínimo del Trabajador
                        Dim SMInt As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: a cap of 1250 with MontoAnterior 900 leaves 350. One day at 400
                        ' pays 800, and since the half of 400 exceeds 350, 350 is exempt and 450
                        ' taxable.
                        Dim ExentoHrs As Double = Max(SMInt * 5 * nExentos - MontoAnterior, 0)

                        aRES(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SMInt Then
                            '>>>>>>>> Si el trabajador gana o hasta 1 SM de UMF, todas las horas extras son libres y no se gravan
                            aRES(1) = aRES(0)
                        ElseIf aRES(0) / 2 <= ExentoHrs Then
                            aRES(1) = aRES(0) / 2
                            aRES(2) = aRES(0) / 2
                        Else
                            aRES(1) = ExentoHrs
                            aRES(2) = aRES(0) - ExentoHrs
                        End If
                    End If
                End With
            End With
            Return aRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices holidays at twice SueldoDiario per day and splits them against a cap based on the
    ''' number of holiday days rounded up. MontoAnterior does not reduce this cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim aRES(3) As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If (Dias > 0) Then
                        '>>>>>>>> Obtenemos el Salario Mínimo del Trabajador
                        Dim SMInt As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The incoming nExentos is replaced by Dias rounded up. Example: 1.5 gives
                        ' 2 and 2.0 stays 2, so 1.5 days with SMInt 250 give a cap of 2500.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim ExentoHrs As Double = SMInt * 5 * nExentos

                        aRES(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SMInt Then
                            '>>>>>>>> Si el trabajador gana o hasta 1 SM de UMF, todas las horas extras son libres y no se gravan
                            aRES(1) = aRES(0)
                        ElseIf aRES(0) / 2 <= ExentoHrs Then
                            aRES(1) = aRES(0) / 2
                            aRES(2) = aRES(0) / 2
                        Else
                            aRES(1) = ExentoHrs
                            aRES(2) = aRES(0) - ExentoHrs
                        End If
                    End If
                End With
            End With
            Return aRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero captured value among Cap1, Cap2 and Cap3 as the salary advance and
    ''' adds it to PGR1 like the other captured perceptions.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' If all three captures are zero, Total keeps its earlier value, and that value is
                ' still added to PGR1 and made fully taxable.
                If (.Item("12").Cap1 <> 0) Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf (.Item("12").Cap2 <> 0) Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf (.Item("12").Cap3 <> 0) Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

End Class
