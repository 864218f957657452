' Calculates income concepts for one worker in one payroll period and writes the results into the
' shared concept collection, which is keyed by concept code. Each public method either takes a
' captured value (Capturado/Cap1) or derives an amount from the worker, the period and the global
' parameters in gPARAMS02. It then sets Total and splits it into Exento and Gravado, and several
' methods also add to the accumulators PGR1, PGR2, EX10, EX17, EX18 and EXEN. Because all methods
' share one collection, call order matters: 08A reads concept 31's Total, and any method that adds
' with += adds again if it is run twice. The overtime method first groups time records by week,
' then passes each week through private helpers that return Double arrays (0 paid, 1 exempt, 2
' taxed, 3 exempt accumulation) while it spends a weekly exemption cap. Exceptions are shown in a
' message box and are not rethrown, so concepts can be left partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

#Region "INGRESOS"

    ''' <summary>
    ''' Pending days. The order of precedence is: captured DPEND days, which are multiplied by
    ''' SueldoDiario; otherwise a captured 05 amount, used as it is; otherwise, only for operation
    ''' "N", a day count taken from the worker's dates.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a branch that assigns nothing leaves 0 rather than
                ' an earlier value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' If DPEND is captured with Cap1 = 0, both totals stay 0, and the 05 capture and
                ' the date calculation are not tried.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    ' In this branch Cap1 holds an amount, not days, so it is copied straight to
                    ' Total and 05.Cap1 keeps the captured value.
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1

                Else

                    ' The date-based calculation runs only when the trimmed operation is "N"; any
                    ' other operation leaves both totals at 0.
                    If Operacion.Trim = "N" Then
                        ' This applies to a worker with no perceptions in the previous period
                        ' whose last movement was "A" or "R" and falls inside the previous
                        ' period's dates.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DayOfYear here gives the day difference between the two dates.
                                ' For example, a movement on the 10th with a period starting on
                                ' the 16th gives 6 days, and a SueldoDiario of 300 then gives 05 =
                                ' 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' The count is clamped to 0 when the movement date is after the
                                ' period start.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' This is the same calculation for a worker with a blank last
                            ' movement, using FechaIngreso as the start of the pending days.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If

                End If
                ' Concept 05 is fully taxed on every path, so Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is only displayed, so whatever Total and Cap1 were assigned before the
            ' exception stays in place.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 replaces Total; otherwise the Total already in the collection is kept.
    ''' Either way, the whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured amount replaces Total, the amount is added to PGR1, and it is fully taxed.
    ''' Without a capture, the existing Total is used as it is.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' This is an addition, not an assignment, so running the method twice counts 07
                ' twice in PGR1.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' This follows the same pattern as 07: the captured amount or the existing Total is added to
    ''' PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays 16 times the daily base minus concept 31's Total, floored at 0, to active workers with
    ''' CategoriaFactor "S", unless a value is captured. The result goes to PGR2 and is fully taxed.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Reset so that workers who are not eligible, or who have 31 = 0, get 0 instead of
                ' a leftover value.
                .Item("08A").Total = 0
                Dim mtobillete As Double
                With mTRABAJADOR
                    ' LoadKardexBasico runs before the Activo and CategoriaFactor checks, and it
                    ' runs even when the value is captured.
                    .LoadKardexBasico()
                    If mCONCEPTOS.Item("08A").Capturado Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        If .Activo And .CategoriaFactor = "S" Then
                            ' Only the exact text "SI" selects UMA_Diario; any other value falls
                            ' back to the minimum wage.
                            mtobillete = IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mmonto = mtobillete * 16

                            ' Concept 31 must already be calculated, since the amount paid here is
                            ' what 31 leaves of the 16 days. If 31 is zero, nothing is paid, and
                            ' a 31 above 1600 gives 0.
                            If mCONCEPTOS.Item("31").Total <> 0 Then
                                ' Worked example: with UMA_Diario 100, the amount is 1600. If 31 =
                                ' 400, then 08A = 1200. If 31 = 2000, the difference is negative
                                ' and is clamped to 0 on the next line.
                                mCONCEPTOS.Item("08A").Total = mmonto - mCONCEPTOS.Item("31").Total
                                If mCONCEPTOS.Item("08A").Total < 0 Then mCONCEPTOS.Item("08A").Total = 0
                            End If

                        End If
                    End If
                End With

                ' This concept goes to PGR2, not PGR1, unlike 07 and 08.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overtime, Sunday and rest-day pay. A first pass adds up the time records per week into j. A
    ''' second pass splits each week's hours into doubles and triples and pays concepts 10, 11, 17,
    ''' 18 and 10C, while spending a per-week exempt cap. Finally, the exempt accumulators are added
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records, the method returns before any concept is touched, including the
        ' resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mHE As CLS_TIEMPoEXTRA = Nothing
                        Dim mHE_ As CLS_TIEMPoEXTRA
                        Dim j As CLS_TIEMPoEXTRA_COLLECTION

                        ' Only these three totals are reset here. 10.Cap1, the Exento values and
                        ' the 17, 18, 10C, EX17 and EX18 totals are added to with += and are not
                        ' reset in this method.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim mPAGOHRS_DOMINGO(), mPAGOHRS_TRIPLES(), mPAGOHRS_FESTIVO(), mPAGOHRS_DESCANSO(), mPAGOHRS_DOBLES() As Double
                        Dim mMONTOMAXIMOEXTRA As Double = 0
                        Dim mEXENTADOS As Double = 0
                        Dim _SEMANAANT As Integer = 0
                        Dim mSEMANAS As Integer

                        Dim mACUM As Double = 0
                        Dim mREG As Integer = 0
                        Dim mHORASMAXIMAS_DOBLES As Double
                        Dim mHoras() As Double
                        Dim mREGANT As Double = 0
                        Dim mEXENTO As Double

                        j = New CLS_TIEMPoEXTRA_COLLECTION

                        '==== SUMARIZAMOS LAS HORAS POR SEMANAS
                        mREG = 0
                        ' The grouping assumes that records of the same week arrive one after
                        ' another, because a new aggregate is started whenever Semana differs from
                        ' the previous record's week.
                        For Each _HE_ As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            mREG = mREG + 1
                            ' _SEMANAANT starts at 0, so the first record with a non-zero week
                            ' always opens a new aggregate keyed by its week number as text.
                            If _HE_.Semana <> _SEMANAANT Then
                                mHE = New CLS_TIEMPoEXTRA
                                mHE.ClaveConcepto = _HE_.Semana.ToString
                            Else
                                mHE = j.Item(_HE_.Semana.ToString)
                            End If
                            mHE.DescansoActuales += _HE_.DescansoActuales
                            mHE.DescansoAnteriores += _HE_.DescansoAnteriores
                            mHE.DescansoTotal += _HE_.DescansoTotal
                            mHE.FestivoActual += _HE_.FestivoActual
                            mHE.FestivoAnteriores += _HE_.FestivoAnteriores
                            mHE.FestivoTotal += _HE_.FestivoTotal
                            mHE.HorasExtraActuales += _HE_.HorasExtraActuales
                            mHE.HorasExtraAnteriores += _HE_.HorasExtraAnteriores
                            mHE.HorasExtraTotales += _HE_.HorasExtraTotales


                            mHE.HorasExtra_fijas += _HE_.HorasExtra_fijas


                            mHE.ClavePeriodo = _HE_.ClavePeriodo
                            mHE.Semana = _HE_.Semana
                            j.Add(mHE)
                            _SEMANAANT = _HE_.Semana
                        Next
                        _SEMANAANT = 0
                        ' This is the daily base for the cap: UMA_Diario when concept 10 is
                        ' flagged Exento_UMA, otherwise the minimum wage.
                        mEXENTADOS = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        '==============================================================


                        For Each _HE_ As CLS_TIEMPoEXTRA In j
                            ' The cap is recomputed on every iteration, so each week gets a fresh
                            ' cap: the base times 10 for categories starting with "Q", otherwise
                            ' times 5. For example, a base of 100 in a non-Q period gives a cap of
                            ' 500.
                            mMONTOMAXIMOEXTRA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            mMONTOMAXIMOEXTRA = mEXENTADOS * mMONTOMAXIMOEXTRA

                            If _HE_.Semana <> _SEMANAANT Then
                                ' The running exempt total that is passed to the helpers restarts
                                ' whenever the week changes.
                                mACUM = 0
                            End If
                            mREGANT = mREG
                            ' Hours up to the limit (18 for "Q", 9 otherwise) are paid as doubles
                            ' and the rest as triples. For example, 12 hours in a non-Q period
                            ' gives 9 doubles and 3 triples.
                            mHORASMAXIMAS_DOBLES = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            With _HE_
                                If _HE_.HorasExtraActuales >= mHORASMAXIMAS_DOBLES Then
                                    .HorasExtraDobles += mHORASMAXIMAS_DOBLES
                                Else
                                    .HorasExtraDobles += _HE_.HorasExtraActuales
                                End If
                            End With
                            With _HE_
                                If _HE_.HorasExtraActuales >= mHORASMAXIMAS_DOBLES Then
                                    .HorasExtraTriples += _HE_.HorasExtraActuales - mHORASMAXIMAS_DOBLES
                                Else
                                    .HorasExtraTriples += 0
                                End If
                            End With
                            ' This check reads mHE, the last aggregate built in the first pass,
                            ' not the current week, so every week gets the same result. When it is
                            ' True, only fixed overtime below is processed.
                            If mHE.IsSemanaTrunca = False Then
                                '--------------------> HORAS DOBLES <--------------------
                                mHoras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _HE_.HorasExtraDobles, 0, mREGANT, mACUM, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += _HE_.HorasExtraDobles
                                .Item("10").Total += mHoras(0)
                                mACUM += mHoras(3) 'monto exento
                                mEXENTO = mHoras(1)

                                ' Worked example: a SueldoDiario of 400 with 9 double hours pays
                                ' 900, with 450 exempt. Against a cap of 500, the else branch
                                ' applies: EX10 and PGR1 each get 450, and the remaining cap
                                ' becomes 50.
                                If mEXENTO >= mMONTOMAXIMOEXTRA Then 'Ya no hay monto de exento
                                    .Item("EX10").Total += mMONTOMAXIMOEXTRA 'Las horas extras dobles
                                    ' When the exempt amount reaches the cap, only the cap is
                                    ' exempted, the rest of the pay goes to PGR1, and the cap is
                                    ' used up for the rest of the week.
                                    .Item("PGR1").Total += mHoras(0) - mMONTOMAXIMOEXTRA 'Las horas extras dobles gravadas
                                    .Item("10").Exento += mMONTOMAXIMOEXTRA 'Las horas extras dobles exentas
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento 'Las dobles gravadas
                                    mMONTOMAXIMOEXTRA = 0
                                Else 'Aun queda monto exento
                                    .Item("EX10").Total += mHoras(1) 'Las horas extras dobles exentas
                                    .Item("PGR1").Total += mHoras(2) 'Las horas extras dobles gravadas
                                    .Item("10").Exento += mHoras(1) 'Las horas extras dobles exentas
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento 'Menos los exentos = lo grabado
                                    mMONTOMAXIMOEXTRA -= mHoras(1)
                                    mMONTOMAXIMOEXTRA = IIf(mMONTOMAXIMOEXTRA <= 0, 0, mMONTOMAXIMOEXTRA)
                                End If
                                '--------------------> HORAS TRIPLES <--------------------
                                mHoras = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, _HE_.HorasExtraTriples)
                                .Item("11").Cap1 += _HE_.HorasExtraTriples
                                .Item("11").Total += mHoras(0)
                                '----------- Se toma como gravada -----------------
                                .Item("PGR1").Total += mHoras(2) 'Las horas triples son gravadas
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                '--------------------> DOMINGO <--------------------
                                mPAGOHRS_DOMINGO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _HE_.FestivoActual, 0, mREGANT, mACUM, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += _HE_.FestivoActual
                                .Item("17").Total += mPAGOHRS_DOMINGO(0)
                                mACUM += mPAGOHRS_DOMINGO(3) 'monto exento
                                mEXENTO = mPAGOHRS_DOMINGO(1)

                                ' This branch is taken when the exempt amount reaches the cap, or
                                ' when cap remains and there is Sunday pay with hours. In that
                                ' case, if the cap is positive, the helper's full exempt amount is
                                ' recorded and the cap then drops to 0.
                                If mEXENTO >= mMONTOMAXIMOEXTRA Or (mMONTOMAXIMOEXTRA > 0 And .Item("17").Total <> 0 And _HE_.FestivoActual > 0) Then
                                    If mMONTOMAXIMOEXTRA > 0 Then
                                        .Item("EX17").Total += mPAGOHRS_DOMINGO(1)
                                        .Item("17").Exento += mPAGOHRS_DOMINGO(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mMONTOMAXIMOEXTRA = 0
                                    Else
                                        ' When no cap remains, the Sunday pay is left fully taxed
                                        ' and only Gravado is recalculated.
                                        If .Item("17").Total <> 0 And mEXENTO > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            mMONTOMAXIMOEXTRA = 0
                                        End If
                                    End If

                                Else
                                    ' Otherwise, any exempt amount is recorded and subtracted from
                                    ' the cap, which is floored at 0.
                                    If mEXENTO <> 0 Then 'Aun no se llega a la maxima
                                        .Item("EX17").Total += mEXENTO
                                        .Item("17").Exento += mEXENTO
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento 'Menos los exentos = lo grabado
                                        mMONTOMAXIMOEXTRA -= mEXENTO
                                        mMONTOMAXIMOEXTRA = IIf(mMONTOMAXIMOEXTRA <= 0, 0, mMONTOMAXIMOEXTRA)
                                    Else
                                        If .Item("17").Total <> 0 And mEXENTO > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento 'Menos los exentos = lo grabado
                                            mMONTOMAXIMOEXTRA = 0
                                        End If
                                    End If
                                End If
                                '--------------------> DESCANSO <--------------------
                                mPAGOHRS_DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _HE_.DescansoActuales, 0, mREGANT, mACUM, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += _HE_.DescansoActuales
                                .Item("18").Total += mPAGOHRS_DESCANSO(0)
                                mACUM += mPAGOHRS_DESCANSO(3) 'monto exento
                                mEXENTO = mPAGOHRS_DESCANSO(3)

                                ' This branch is reached only while cap remains. It exempts
                                ' exactly the remaining cap and then exhausts it.
                                If mEXENTO >= mMONTOMAXIMOEXTRA And mMONTOMAXIMOEXTRA > 0 Then
                                    .Item("EX18").Total += mMONTOMAXIMOEXTRA
                                    .Item("18").Exento += mMONTOMAXIMOEXTRA
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento 'Menos los exentos = lo grabado
                                    mMONTOMAXIMOEXTRA = 0
                                Else
                                    If mEXENTO > 0 And mMONTOMAXIMOEXTRA > 0 And mEXENTO < mMONTOMAXIMOEXTRA Then 'Aun no se llega a la maxima
                                        .Item("EX18").Total += mPAGOHRS_DESCANSO(1)
                                        .Item("18").Exento += mPAGOHRS_DESCANSO(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento 'Menos los exentos = lo grabado
                                        mMONTOMAXIMOEXTRA -= mPAGOHRS_DESCANSO(1)
                                        mMONTOMAXIMOEXTRA = IIf(mMONTOMAXIMOEXTRA <= 0, 0, mMONTOMAXIMOEXTRA)
                                    Else
                                        ' When no exemption applies but rest-day pay exists, the
                                        ' amount stays fully taxed and the cap is zeroed.
                                        If .Item("18").Total <> 0 And mEXENTO >= 0 Then
                                            .Item("EX18").Total += 0 'Las horas extras exentas
                                            .Item("18").Exento += 0 'Las horas extras exentas
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento 'Menos los exentos = lo grabado
                                            mMONTOMAXIMOEXTRA = 0
                                        End If
                                    End If
                                End If
                            End If


                            '--------------------> HORAS EXTRAS FIJAS <--------------------
                            mHoras = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, _HE_.HorasExtra_fijas, 0, mREGANT, mACUM, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += _HE_.HorasExtra_fijas
                            .Item("10C").Total += mHoras(0)
                            ' Unlike the other concepts, this one adds index 1 to mACUM, because
                            ' the fixed-hours helper returns only this call's exempt amount in
                            ' index 3.
                            mACUM += mHoras(1) 'monto exento
                            mEXENTO = mHoras(1)

                            If mEXENTO >= mMONTOMAXIMOEXTRA And mMONTOMAXIMOEXTRA > 0 Then
                                .Item("EX10").Total += mMONTOMAXIMOEXTRA 'Las horas extras exentas
                                .Item("10C").Exento += mMONTOMAXIMOEXTRA 'Las horas extras exentas
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento 'Menos los exentos = lo grabado
                                mMONTOMAXIMOEXTRA = 0
                            Else
                                If mEXENTO > 0 And mMONTOMAXIMOEXTRA > 0 And mEXENTO < mMONTOMAXIMOEXTRA Then 'Aun no se llega a la maxima
                                    .Item("EX10").Total += mHoras(1) 'Las horas extras exentas
                                    .Item("10C").Exento += mHoras(1) 'Las horas extras exentas
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento 'Menos los exentos = lo grabado
                                    mMONTOMAXIMOEXTRA -= mHoras(1)
                                    mMONTOMAXIMOEXTRA = IIf(mMONTOMAXIMOEXTRA <= 0, 0, mMONTOMAXIMOEXTRA)
                                Else
                                    If .Item("10C").Total <> 0 And mEXENTO >= 0 Then
                                        .Item("EX10").Total += 0 'Las horas extras exentas
                                        .Item("10C").Exento += 0 'Las horas extras exentas
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento 'Menos los exentos = lo grabado
                                        mMONTOMAXIMOEXTRA = 0
                                    End If
                                End If
                            End If


                            _SEMANAANT = _HE_.Semana
                        Next

                        ' The exempt totals are added to EXEN, which this method does not reset,
                        ' so an earlier value in EXEN is kept and added to.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total  'Domingo
                        .Item("EXEN").Total += .Item("EX18").Total  'Descanso trabajado


                    End With
                End With
            End With

        Catch ex As Exception
            ' An exception stops the remaining weeks, and the totals already accumulated stay in
            ' the collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay is SueldoDiario / 8 × 3 × hours, placed in index 0 and, as fully taxed, in
    ''' index 2; indexes 1 and 3 stay 0. For example, 400 with 3 hours gives 450. Zero or negative
    ''' hours return all zeros. After an exception the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mPAGO(0 To 3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' This runs only for positive hours; otherwise the array keeps its default
                    ' zeros.
                    mPAGO(0) = (.SueldoDiario / 8) * 3 * Horas
                    mPAGO(2) = mPAGO(0)
                    mPAGO(2) = mPAGO(0)
                End If
            End With
            Return mPAGO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay is SueldoDiario / 8 × 2 × hours, with the exempt part limited by a cap of
    ''' the daily base × 10 ("Q") or × 5 and by AcumEx, the exempt amount already used this week.
    ''' Index 4 is never written.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mPAGO(0 To 4) As Double
        Dim mTOPE As Double
        Dim mMONTOGRAVADO As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        '-> Obtenemos el monto maximo a exentar por los dias sin cobrar.
                        mTOPE = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mHORASMAXIMAS As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        mTOPE = mTOPE * mHORASMAXIMAS
                        mPAGO(0) = (.SueldoDiario / 8) * 2 * Horas
                        ' For a worker earning at or below the minimum wage, the whole payment is
                        ' exempt and index 2 stays 0.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mPAGO(1) = mPAGO(0) 'No tiene grabado 
                            mPAGO(3) = mPAGO(0) 'Actualizacion de los exentos
                        Else '================ PERCEPCION MAYOR AL SALARIO MINIMO =========================================
                            ' Above the minimum wage, half the payment is exempt up to the cap.
                            ' For example, a payment of 900 gives 450 exempt and 450 taxed; a
                            ' payment of 1200 against a cap of 500 gives 500 exempt and 700 taxed.
                            If mPAGO(0) / 2 <= mTOPE Then
                                mPAGO(1) = mPAGO(0) / 2 'Exento 
                                mPAGO(2) = mPAGO(0) / 2 'No Exento
                                mPAGO(3) = mPAGO(0) / 2 'Actualizacion de los exentos
                            Else
                                mPAGO(1) = mTOPE 'Exento
                                mPAGO(2) = mPAGO(0) - mTOPE 'No Exento
                                mPAGO(3) = mTOPE 'Actualizacion de los exentos
                            End If
                        End If
                        ' Worked example: with a cap of 500, AcumEx 300 and a new exempt amount of
                        ' 450, the sum 750 exceeds 500. The exempt amount becomes 200, the taxed
                        ' amount becomes 900 − 200 = 700, and index 3 is set to the cap.
                        If AcumEx + mPAGO(3) > mTOPE Then
                            mPAGO(1) = mTOPE - AcumEx
                            ' The exempt amount is clamped to 0 when AcumEx is already above the
                            ' cap.
                            mPAGO(1) = IIf(mPAGO(1) < 0, 0, mPAGO(1))
                            mPAGO(2) = mPAGO(0) - mPAGO(1) 'No Exento
                            mPAGO(3) = mTOPE 'Actualizacion de los exentos
                        Else
                            ' Below the cap, index 3 returns the new running total rather than
                            ' this call's exempt amount.
                            mPAGO(3) = AcumEx + mPAGO(3) ' Si no llego al monto maximo se actualiza el monto
                        End If
                    End If
                End With
            End With
            Return mPAGO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            ' After the message, execution leaves the Try without a Return, so the caller receives
            ' Nothing.
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime pay is SueldoDiario / 7 × 2 × hours. The cap is always base × 5, whatever the
    ''' category, and AcumEx is not applied, so index 3 holds only this call's exempt amount.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mPAGO(0 To 4) As Double
        Dim mTOPE As Double
        Dim mMONTOGRAVADO As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        '-> Obtenemos el monto maximo a exentar por los dias sin cobrar.
                        mTOPE = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mHORASMAXIMAS As Double = 5
                        mTOPE = mTOPE * mHORASMAXIMAS
                        ' Worked example: a SueldoDiario of 350 with 2 hours gives 350 / 7 × 2 × 2
                        ' = 200. Above the minimum wage, that is 100 exempt and 100 taxed.
                        mPAGO(0) = (.SueldoDiario / 7) * 2 * Horas
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mPAGO(1) = mPAGO(0) 'No tiene grabado 
                            mPAGO(3) = mPAGO(0) 'Actualizacion de los exentos
                        Else '================ PERCEPCION MAYOR AL SALARIO MINIMO =========================================
                            ' The split is the same as for double hours: half exempt up to the
                            ' cap, with the remainder taxed.
                            If mPAGO(0) / 2 <= mTOPE Then
                                mPAGO(1) = mPAGO(0) / 2 'Exento 
                                mPAGO(2) = mPAGO(0) / 2 'No Exento
                                mPAGO(3) = mPAGO(0) / 2 'Actualizacion de los exentos
                            Else
                                mPAGO(1) = mTOPE 'Exento
                                mPAGO(2) = mPAGO(0) - mTOPE 'No Exento
                                mPAGO(3) = mTOPE 'Actualizacion de los exentos
                            End If
                        End If
                    End If
                End With
            End With
            Return mPAGO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            ' On error, the message is shown and the function returns Nothing.
            Exit Try
        End Try
    End Function

#End Region

End Class
