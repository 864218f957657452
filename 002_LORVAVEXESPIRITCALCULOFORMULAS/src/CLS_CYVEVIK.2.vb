' Computes pay concepts for overtime hours, double shifts, worked holidays, worked rest days and
' the Sunday premium, writing amounts into a concept collection keyed by code (Total, Exento,
' Gravado, Cap1) and adding exempt amounts to the EX-prefixed and EXEN entries. p_10_HORAS_EXTRAS_
' merges consecutive time rows by week, splits hours into double and triple, and calls the private
' SUB_ helpers. Each helper returns a Double array of total amount, exempt part, taxable part and
' a running exempt accumulator. One exempt budget per week group, derived from GetSalarioMinimo_,
' is drawn down by concepts 10, 17 and 18 in that order. Each method catches its own exceptions
' and shows them in a MessageBox instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds overtime, holiday, rest-day and fixed-overtime amounts from the time rows in
    ''' mCONCEPTOSHrs. It runs in two passes: first it merges rows into per-week groups, then it
    ''' prices each group and spends that group's exempt budget.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time collection, it returns before any concept total is reset, so earlier values
        ' stay in place.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mTE As CLS_TIEMPoEXTRA
            With mPERIODO
                With mCONCEPTOS
                    Dim Gravado As Double
                    ' Only 10, EX10 and 11 are zeroed here. Concepts 17, 18, 10C and every Cap1
                    ' use += below, so they add on top of whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim AcumEx As Double = 0
                    Dim mListaFiltrada As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim iTMP As Double
                    Dim nSemana As Integer
                    Dim mTEt As CLS_TIEMPoEXTRA
                    Dim Contador As Integer = 0
                    ' First pass: rows are expected grouped by Semana. A row whose week differs
                    ' from the previous row starts a new accumulator; a row with the same week
                    ' adds into the accumulator already stored under that week's key.
                    For Each iHS As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        ' Contador ends as the number of raw input rows, not the number of week
                        ' groups, and is later passed to the helpers as nExentos.
                        Contador = Contador + 1
                        If iHS.Semana <> nSemana Then
                            mTEt = New CLS_TIEMPoEXTRA
                            mTEt.ClaveConcepto = iHS.Semana.ToString
                        Else
                            mTEt = mListaFiltrada.Item(iHS.Semana.ToString)
                        End If

                        With mTEt
                            .DescansoActuales += iHS.DescansoActuales
                            .DescansoAnteriores += iHS.DescansoAnteriores
                            .DescansoTotal += iHS.DescansoTotal
                            .FestivoActual += iHS.FestivoActual
                            .FestivoAnteriores += iHS.FestivoAnteriores
                            .FestivoTotal += iHS.FestivoTotal
                            .HorasExtraActuales += iHS.HorasExtraActuales
                            .HorasExtraAnteriores += iHS.HorasExtraAnteriores
                            .HorasExtraTotales += iHS.HorasExtraTotales
                            .HorasExtra_fijas += iHS.HorasExtra_fijas
                        End With
                        mTEt.ClavePeriodo = iHS.ClavePeriodo
                        mTEt.Semana = iHS.Semana
                        mListaFiltrada.Add(mTEt)
                        ' Remembering the last week is what makes only consecutive rows merge; the
                        ' same week appearing again after another week starts a fresh accumulator.
                        nSemana = iHS.Semana
                    Next
                    ' Reset so that the first group in the second pass counts as a week change and
                    ' starts with Gravado at zero.
                    nSemana = 0
                    Dim nExentoX As Integer
                    Dim HrsEx10 As Integer
                    Dim nExentosEx10 As Integer
                    Dim MontoExento As Double
                    Dim SueldoMinimo As Double
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    For Each iHS As CLS_TIEMPoEXTRA In mListaFiltrada
                        ' Exempt budget per group is the minimum wage × 10 when Categoria starts
                        ' with "Q", and × 5 otherwise. Example: minimum 200 and category "Q…"
                        ' gives a budget of 2000.
                        nExentoX = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        MontoExento = SueldoMinimo * nExentoX
                        ' Gravado carries the accumulated exempt figure across groups of the same
                        ' week and restarts at zero on a new week.
                        If iHS.Semana <> nSemana Then Gravado = 0
                        iTMP = Contador
                        ' Double-rate hours are capped at 18 for "Q" categories and 9 otherwise.
                        ' Example: 20 overtime hours in a "Q" period give 18 doubles and 2
                        ' triples; 7 hours in another category give 7 doubles and 0 triples.
                        nExentosEx10 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        HrsEx10 = nExentosEx10
                        With iHS
                            .HorasExtraDobles += IIf(iHS.HorasExtraActuales >= HrsEx10, HrsEx10, iHS.HorasExtraActuales)
                            .HorasExtraTriples += IIf(iHS.HorasExtraActuales >= HrsEx10, iHS.HorasExtraActuales - HrsEx10, 0)
                        End With
                        If Not mTEt.IsSemanaTrunca Then
                            ' MontoAnterior is passed as 0, and Gravado is passed as AcumEx so the
                            ' helper can limit its exempt part against what was already exempted
                            ' this week.
                            Dim HOrasEx10 As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, iHS.HorasExtraDobles, 0, iTMP, Gravado)
                            .Item("10").Cap1 += iHS.HorasExtraDobles
                            .Item("10").Total += HOrasEx10(0)
                            ' Index 3 of the helper's result is its updated exempt accumulator; it
                            ' is added into Gravado before the next helper receives it.
                            Gravado += HOrasEx10(3)
                            Dim MontoEx10 As Double = HOrasEx10(1)
                            ' The helper's exempt part is limited again by what remains of this
                            ' group's budget. When the part reaches the budget, only the remainder
                            ' is exempt and the budget is emptied for 17 and 18.
                            If MontoEx10 >= MontoExento Then
                                .Item("EX10").Total += MontoExento
                                .Item("10").Exento += MontoExento
                                .Item("10").Gravado = .Item("10").Total - (.Item("10").Exento)
                                MontoExento = 0
                            Else
                                .Item("EX10").Total += HOrasEx10(1)
                                .Item("10").Exento += HOrasEx10(1)
                                .Item("10").Gravado = .Item("10").Total - (.Item("10").Exento)
                                ' Example: budget 1000 and exempt part 300 leave 700 of budget for
                                ' holidays and rest days.
                                MontoExento = MontoExento - HOrasEx10(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            End If

                            ' Triple-rate hours carry no exempt part, so all of concept 11 is
                            ' taxable; its Exento is forced to 0 on every group.
                            Dim HrsExTriples As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, iHS.HorasExtraTriples)
                            .Item("11").Cap1 += iHS.HorasExtraTriples
                            .Item("11").Total += HrsExTriples(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - (.Item("11").Exento)

                            ' Holiday days use the same shared budget after concept 10 has taken
                            ' its share.
                            Dim Festivo As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, iHS.FestivoActual, 0, iTMP, Gravado)
                            .Item("17").Cap1 += iHS.FestivoActual
                            .Item("17").Total += Festivo(0)
                            Gravado += Festivo(3)
                            Dim MontoEx17 As Double = Festivo(1)
                            If MontoEx17 >= MontoExento Then
                                If MontoExento > 0 Then
                                    .Item("EX17").Total += MontoExento
                                    .Item("17").Exento += MontoExento
                                    .Item("17").Gravado = .Item("17").Total - (.Item("17").Exento)
                                    MontoExento = 0
                                Else
                                    ' When the budget is already spent but concept 17 has an
                                    ' amount, a token 0.01 is still recorded as exempt.
                                    If Not .Item("17").Total = 0 Then
                                        .Item("EX17").Total += 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - (.Item("17").Exento)
                                        MontoExento = 0
                                    End If

                                End If
                            Else
                                If Not MontoEx17 = 0 Then
                                    .Item("EX17").Total += MontoEx17
                                    .Item("17").Exento += MontoEx17
                                    .Item("17").Gravado = .Item("17").Total - (.Item("17").Exento)
                                    MontoExento = MontoExento - MontoEx17
                                    MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                                Else
                                    If Not .Item("17").Total = 0 And MontoEx17 > 0 Then
                                        .Item("EX17").Total += 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - (.Item("17").Exento)
                                        MontoExento = 0
                                    End If
                                End If
                            End If

                            ' Rest days draw on whatever budget concepts 10 and 17 left.
                            ' SUB_DESCANSO_ receives iTMP (the raw row count) as its multiplier
                            ' for its own cap.
                            Dim Descanso As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, iHS.DescansoActuales, 0, iTMP, Gravado)
                            .Item("18").Cap1 += iHS.DescansoActuales
                            .Item("18").Total += Descanso(0)
                            Gravado += Descanso(3)
                            Dim MontoEx18 As Double = Descanso(1)
                            If MontoEx18 >= MontoExento Then
                                .Item("EX18").Total += MontoExento
                                .Item("18").Exento += MontoExento
                                .Item("18").Gravado = .Item("18").Total - (.Item("18").Exento)
                                MontoExento = 0
                            Else
                                .Item("EX18").Total += Descanso(1)
                                .Item("18").Exento += Descanso(1)
                                .Item("18").Gravado = .Item("18").Total - (.Item("18").Exento)
                                MontoExento = MontoExento - Descanso(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            End If

                            ' Fixed overtime is not checked against the group budget; its exempt
                            ' part goes into 10C and is also added to the EX10 total.
                            Dim HOrasExFijas As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, iHS.HorasExtra_fijas, 0, iTMP, Gravado)
                            .Item("10C").Cap1 += iHS.HorasExtra_fijas
                            .Item("10C").Total += HOrasExFijas(0)
                            .Item("EX10").Total += HOrasExFijas(1)
                            .Item("10C").Exento += HOrasExFijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - (.Item("10C").Exento)
                            Gravado += HOrasExFijas(3)
                            nSemana = iHS.Semana
                        End If
                    Next

                    ' After all groups, the exempt totals of 10, 17 and 18 are added to the
                    ' overall EXEN total; because EXEN uses +=, it must have been reset by the
                    ' caller before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double-rate overtime. The result has five slots: 0 = total amount, 1 = exempt part, 2
    ''' = taxable part, 3 = exempt accumulator including AcumEx. With Horas ≤ 0 all slots stay 0.
    ''' After an exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Try
            Dim SueldoTopado As Double
            Dim nExentosEx10 As Double
            Dim dblResultado(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        SueldoTopado = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Exempt cap: minimum wage × 10 for "Q" categories, × 5 otherwise.
                        nExentosEx10 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim MontoExento As Double
                        MontoExento = SueldoTopado * nExentosEx10
                        ' Hourly rate is the daily wage / 8, paid double. Example: wage 400 and 4
                        ' hours give 400/8 × 2 × 4 = 400.
                        dblResultado(0) = (mTRABAJADOR.SueldoDiario / 8 * 2) * Horas

                        ' A worker earning no more than the minimum has the whole amount exempt,
                        ' and slot 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= SueldoTopado Then
                            dblResultado(1) = dblResultado(0)
                            dblResultado(3) = dblResultado(0)
                        Else
                            ' Otherwise half is exempt, up to the cap. Example: amount 400,
                            ' minimum 200, non-Q cap 1000: half is 200 ≤ 1000, so 200 is exempt
                            ' and 200 is taxable.
                            If dblResultado(0) / 2 <= MontoExento Then
                                dblResultado(1) = dblResultado(0) / 2
                                dblResultado(2) = dblResultado(0) / 2
                                dblResultado(3) = dblResultado(0) / 2
                            Else
                                dblResultado(1) = MontoExento
                                dblResultado(2) = dblResultado(0) - MontoExento
                                dblResultado(3) = MontoExento
                            End If
                        End If
                        ' The week's accumulated exempt is checked against the cap. Example:
                        ' AcumEx 900 plus 200 exceeds 1000, so only 100 stays exempt and slot 3
                        ' becomes 1000. If AcumEx already exceeds the cap, the exempt part is
                        ' clamped to 0.
                        If AcumEx + dblResultado(3) > MontoExento Then
                            dblResultado(1) = MontoExento - AcumEx
                            If dblResultado(1) < 0 Then dblResultado(1) = 0
                            dblResultado(3) = MontoExento
                        Else
                            dblResultado(3) = AcumEx + dblResultado(3)
                        End If
                    End If
                    SUB_HORAS_EXTRAS_DOBLES_P_ = dblResultado
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple-rate overtime at daily wage / 8 × 3 per hour. The whole amount goes to slots 0
    ''' and 2, and slots 1 and 3 stay 0. Example: wage 400 and 2 hours give 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim dblResultado(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    dblResultado(0) = (.SueldoDiario / 8 * 3) * Horas
                    dblResultado(2) = dblResultado(0)
                    dblResultado(2) = dblResultado(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = dblResultado
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holiday days at twice the daily wage per day. The five-slot result and the
    ''' exempt logic match SUB_HORAS_EXTRAS_DOBLES_P_, but the cap depends on the number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Try
            Dim SueldoTopado As Double
            Dim dblResultado(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SueldoTopado = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The nExentos argument is overwritten with Dias rounded up: 1.5 days
                        ' gives 2, and 2.0 stays 2.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                        Dim MontoExento As Double
                        ' Cap is minimum wage × 5 per started day. Example: minimum 200 and 1.5
                        ' days give 200 × 5 × 2 = 2000.
                        MontoExento = SueldoTopado * 5 * nExentos
                        dblResultado(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= SueldoTopado Then
                            dblResultado(1) = dblResultado(0)
                            dblResultado(3) = dblResultado(0)
                        Else
                            If dblResultado(0) / 2 <= MontoExento Then
                                dblResultado(1) = dblResultado(0) / 2
                                dblResultado(2) = dblResultado(0) / 2
                                dblResultado(3) = dblResultado(0) / 2
                            Else
                                dblResultado(1) = MontoExento
                                dblResultado(2) = dblResultado(0) - MontoExento
                                dblResultado(3) = MontoExento
                            End If
                        End If
                        If AcumEx + dblResultado(3) > MontoExento Then
                            dblResultado(1) = MontoExento - AcumEx
                            If dblResultado(1) < 0 Then dblResultado(1) = 0
                            dblResultado(3) = MontoExento
                        Else
                            dblResultado(3) = AcumEx + dblResultado(3)
                        End If
                    End If
                    SUB_FESTIVO_ = dblResultado
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked rest days at twice the daily wage per day, with the same five-slot result.
    ''' Unlike SUB_FESTIVO_, it uses nExentos exactly as the caller passes it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Try
            Dim SueldoTopado As Double
            Dim dblResultado(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SueldoTopado = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double
                        ' Cap is minimum wage × 5 × nExentos. With nExentos 0 the cap is 0, so a
                        ' wage above the minimum leaves slot 1 at 0.
                        MontoExento = SueldoTopado * 5 * nExentos
                        dblResultado(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= SueldoTopado Then
                            dblResultado(1) = dblResultado(0)
                            dblResultado(3) = dblResultado(0)
                        Else
                            If dblResultado(0) / 2 <= MontoExento Then
                                dblResultado(1) = dblResultado(0) / 2
                                dblResultado(2) = dblResultado(0) / 2
                                dblResultado(3) = dblResultado(0) / 2
                            Else
                                dblResultado(1) = MontoExento
                                dblResultado(2) = dblResultado(0) - MontoExento
                                dblResultado(3) = MontoExento
                            End If
                        End If
                        ' Same accumulator clamp as the other helpers: the exempt part cannot push
                        ' AcumEx past the cap, and it never goes negative.
                        If AcumEx + dblResultado(3) > MontoExento Then
                            dblResultado(1) = MontoExento - AcumEx
                            If dblResultado(1) < 0 Then dblResultado(1) = 0
                            dblResultado(3) = MontoExento
                        Else
                            dblResultado(3) = AcumEx + dblResultado(3)
                        End If
                    End If
                    SUB_DESCANSO_ = dblResultado
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed overtime hours with the same five-slot result. Its cap is always minimum wage ×
    ''' 5, whatever the category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Try
            Dim SueldoTopado As Double
            Dim dblResultado(4) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        SueldoTopado = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double
                        MontoExento = SueldoTopado * 5
                        ' The hourly rate here divides the daily wage by 7, not 8. Example: wage
                        ' 350 and 3 hours give 350/7 × 2 × 3 = 300.
                        dblResultado(0) = (mTRABAJADOR.SueldoDiario / 7 * 2) * Horas

                        If mTRABAJADOR.SueldoDiario <= SueldoTopado Then
                            dblResultado(1) = dblResultado(0)
                            dblResultado(3) = dblResultado(0)
                        Else
                            If dblResultado(0) / 2 <= MontoExento Then
                                dblResultado(1) = dblResultado(0) / 2
                                dblResultado(2) = dblResultado(0) / 2
                                dblResultado(3) = dblResultado(0) / 2
                            Else
                                dblResultado(1) = MontoExento
                                dblResultado(2) = dblResultado(0) - MontoExento
                                dblResultado(3) = MontoExento
                            End If

                        End If
                        If AcumEx + dblResultado(3) > MontoExento Then
                            dblResultado(1) = MontoExento - AcumEx
                            If dblResultado(1) < 0 Then dblResultado(1) = 0
                            dblResultado(3) = MontoExento
                        Else
                            dblResultado(3) = AcumEx + dblResultado(3)
                        End If
                    End If
                    SUB_HORAS_EXTRAS_FIJAS_P_ = dblResultado
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 15 entirely as taxable income.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' For a captured concept, Cap1 is a count of shifts paid at twice the daily wage;
                ' if Cap1 is 0, Cap2 is taken as a ready amount. Example: Cap1 2 and wage 300 give
                ' 1200.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2))
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' An uncaptured concept always uses Cap1, so it becomes 0 when Cap1 is 0.
                    .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2))
                End If

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked holidays from captured days (Cap1) plus an extra amount (Cap2). It
    ''' overwrites EX17 instead of adding to it, and it does not add to EXEN.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SueldoMinimo As Double
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    ' The full holiday amount is added to the PGR1 total before it is split into
                    ' exempt and taxable parts.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Half the amount is exempt, capped at minimum × 5 below 2 days and at minimum
                    ' × 10 from 2 days on. Example: Cap1 1, wage 300, minimum 200: total 600, half
                    ' 300 ≤ 1000, so 300 is exempt and 300 is taxable.
                    If .Item("17").Cap1 < 2 Then
                        If ((.Item("17").Total / 2) > (SueldoMinimo * 5)) Then
                            .Item("17").Exento = (SueldoMinimo * 5)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        If ((.Item("17").Total / 2) > (SueldoMinimo * 10)) Then
                            .Item("17").Exento = (SueldoMinimo * 10)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    End If
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked rest days with the same half-exempt rule as concept 17, but without the PGR1
    ''' addition.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SueldoMinimo As Double
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Total is recomputed only when the concept is captured; otherwise the Total
                    ' already stored is split as it is.
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If

                    .Item("18").Exento = 0
                    ' The cap tiers follow Cap1 even when the amount came from Cap2. Example: Cap1
                    ' 3, wage 1500, minimum 200: total 9000, half 4500 > 2000, so 2000 is exempt
                    ' and 7000 is taxable.
                    If .Item("18").Cap1 < 2 Then
                        If ((.Item("18").Total / 2) > (SueldoMinimo * 5)) Then
                            .Item("18").Exento = (SueldoMinimo * 5)
                        Else
                            .Item("18").Exento = ((.Item("18").Total / 2))
                        End If
                    Else
                        If ((.Item("18").Total / 2) > (SueldoMinimo * 10)) Then
                            .Item("18").Exento = (SueldoMinimo * 10)
                        Else
                            .Item("18").Exento = ((.Item("18").Total / 2))
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium (concept 19). It exempts up to one minimum wage per Sunday
    ''' counted, and adds the part above that limit to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Diferencia As Double
                        Dim SueldoMinimo As Double
                        ' Nothing is calculated when DVIG and DAUS totals are equal. EX19 is still
                        ' added to EXEN below.
                        Diferencia = .Item("DVIG").Total - .Item("DAUS").Total
                        If Diferencia <> 0 Then
                            If .Item("19").Cap1 <> 0 _
                                Or .Item("19").Cap2 <> 0 _
                                Or .Item("19").Cap3 <> 0 _
                                Or .Item("19").Capturado Then
                                ' The capture fields are checked in priority order. With Cap3 set,
                                ' Cap2 is the Sunday count and Cap3 is the rate. Example: Cap2 2,
                                ' wage 500, Cap3 0.25 give 250, under the 400 limit for minimum
                                ' 200, so all of it is exempt.
                                If .Item("19").Cap3 <> 0 Then
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > (SueldoMinimo * .Item("19").Cap2) Then
                                        .Item("EX19").Total = (SueldoMinimo * .Item("19").Cap2)
                                        .Item("PGR1").Total += (.Item("19").Total - (SueldoMinimo * .Item("19").Cap2))
                                        .Item("19").Exento = (SueldoMinimo * .Item("19").Cap2)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                ' With Cap2 alone, the rate comes from gPARAMS02.PrimaDominical.
                                ' Example: Cap2 2, wage 2000, rate 0.25 give 1000; the limit is
                                ' 400, so 400 is exempt and 600 is both taxable and added to PGR1.
                                ElseIf .Item("19").Cap2 <> 0 Then
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > (SueldoMinimo * .Item("19").Cap2) Then
                                        .Item("EX19").Total = (SueldoMinimo * .Item("19").Cap2)
                                        .Item("PGR1").Total += (.Item("19").Total - (SueldoMinimo * .Item("19").Cap2))
                                        .Item("19").Exento = (SueldoMinimo * .Item("19").Cap2)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                ' Only the Cap1 path applies the exclusion rules; Cap2 and Cap3
                                ' bypass them.
                                ElseIf .Item("19").Cap1 <> 0 Then
                                    ' The exclusion lists are matched as ",code,", so each list
                                    ' must have commas around every code, including the first and
                                    ' last.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                                    ' Each of these early exits leaves the function before the
                                    ' EXEN addition at the end, so excluded workers add nothing to
                                    ' EXEN.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > (SueldoMinimo * .Item("19").Cap1) Then
                                        .Item("EX19").Total = (SueldoMinimo * .Item("19").Cap1)
                                        .Item("PGR1").Total += (.Item("19").Total - (SueldoMinimo * .Item("19").Cap1))
                                        .Item("19").Exento = (SueldoMinimo * .Item("19").Cap1)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If

                                End If
                            End If

                        End If
                        ' Runs on every path except the early exits, so EX19 must already be
                        ' correct, or zero, when no premium was computed.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
