' Computes payroll concept amounts for one worker and period by writing into a concept collection
' keyed by code strings such as "06", "10" or "PGR1". Most routines read the captured inputs Cap1
' and Cap2 of one concept, set its Total, add that Total to the "PGR1" accumulator and split it
' into Exento and Gravado. The overtime routine merges time records by week and passes each week
' to private helpers. Each helper returns an array holding the pay, the exempt part, the taxable
' part and a running exempt amount. The exempt amounts collect in EX10, EX17 and EX18 and are
' finally added to "EXEN". Since PGR1 and EXEN only grow through +=, each routine adds once per
' call, and every routine catches its own errors and shows them in a message box instead of
' rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, so Cap1=0 and Cap2=500 gives 500; when
    ''' all three are zero Total keeps whatever it already held.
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
                .Item("PGR1").Total += .Item("06").Total
                ' The whole amount is taxable: with Exento fixed at 0, Gravado equals Total.
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

            End With
        Catch ex As Exception
            ' The error is swallowed, so changes made before the failing line, such as an addition
            ' to PGR1, stay in the collection.
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Cap1 counts days at the daily wage and Cap2 is a fixed amount: wage 300, Cap1 2
                ' and Cap2 50 give 650. When Capturado is false, Total is left as it was but is
                ' still added to PGR1.
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Days are paid at twice the daily wage, so wage 300, Cap1 1 and Cap2 0 give 600.
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing time-extra collection leaves every concept untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim cveCALCULO As String
        Dim I As CLS_TIEMPoEXTRA

        Try
            Dim mPERIODOTMP As CLS_PERIODO
            mPERIODOTMP = mPERIODO
            Dim mTRABAJADORTMP As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Only these three totals are reset here; the Cap1 fields and the 17, 18, 10C,
                ' EX17 and EX18 totals are increased with += below and keep what they held before
                ' the call.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim EXN As Double = 0
                'Segregar las semanas
                Dim mConceptoSemanas As New CLS_TIEMPoEXTRA_COLLECTION
                ' cont ends as the number of raw records, not the number of weeks; it is later
                ' passed to the helpers as their exempt multiplier.
                Dim cont As Integer = 0
                Dim lastSemana As Integer
                For Each J As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    cont += 1
                    ' Records are merged only while consecutive ones share a week. A week that
                    ' differs from the previous record starts a new aggregate keyed by the week
                    ' number as text, and a repeated week is looked up under that same key.
                    If J.Semana <> lastSemana Then
                        I = New CLS_TIEMPoEXTRA
                        I.ClaveConcepto = J.Semana.ToString
                    Else
                        I = mConceptoSemanas(J.Semana.ToString)
                    End If

                    ' Every counter of the record is summed into the week aggregate, so two
                    ' records of week 3 with 4 and 5 overtime hours give 9.
                    With I
                        .DescansoActuales += J.DescansoActuales
                        .DescansoAnteriores += J.DescansoAnteriores
                        .DescansoTotal += J.DescansoTotal
                        .FestivoActual += J.FestivoActual
                        .FestivoAnteriores += J.FestivoAnteriores
                        .FestivoTotal += J.FestivoTotal
                        .HorasExtraActuales += J.HorasExtraActuales
                        .HorasExtraAnteriores += J.HorasExtraAnteriores
                        .HorasExtraTotales += J.HorasExtraTotales
                        .HorasExtra_fijas += J.HorasExtra_fijas
                        I.ClavePeriodo = J.ClavePeriodo
                        I.Semana = J.Semana
                        mConceptoSemanas.Add(I)
                    End With
                    lastSemana = J.Semana
                Next
                lastSemana = 0
                ' The minimum wage is read once and reused for every week's exempt budget.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORTMP, mPERIODOTMP)
                Dim TopeHrsDobles As Double
                For Each J As CLS_TIEMPoEXTRA In mConceptoSemanas
                    ' Each week starts a fresh exempt budget of five minimum wages, which double
                    ' hours, holidays and rest days then use up in that order. With a minimum wage
                    ' of 200 the budget is 1000. An exempt double-hours amount of 600 leaves 400,
                    ' and a holiday exempt amount of 500 then takes only 400 and empties it.
                    TopeHrsDobles = SalarioMinimo * 5
                    ' EXN carries the running exempt amount between the helper calls of one week
                    ' and restarts when the week changes; lastSemana is only advanced at the end
                    ' of the block below.
                    If J.Semana <> lastSemana Then EXN = 0
                    Dim semana As Double = cont
                    Dim nExentos As Integer = 200
                    ' The first 200 current overtime hours count as doubles and the rest as
                    ' triples: 210 hours give 200 doubles and 10 triples, while 9 hours give 9
                    ' doubles and none triple.
                    J.HorasExtraDobles += IIf(J.HorasExtraActuales >= nExentos, nExentos, J.HorasExtraActuales)
                    J.HorasExtraTriples += IIf(J.HorasExtraActuales >= nExentos, J.HorasExtraActuales - nExentos, 0)


                    Dim VALORES() As Double
                    Dim VALORES2() As Double
                    Dim VALORES3() As Double
                    Dim VALORES4() As Double
                    Dim VALORES5() As Double
                    Dim Monto As Double

                    ' This tests I, the last aggregate built by the merging loop, not the current
                    ' week J, so every week of this loop gets the same outcome.
                    If Not I.IsSemanaTrunca Then
                        'Horas Extras Dobles
                        VALORES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, J.HorasExtraDobles, 0, CInt(semana), EXN)
                        'Acreditamos
                        .Item("10").Cap1 += J.HorasExtraDobles
                        .Item("10").Total += VALORES(0)
                        ' Index 3 is the helper's running exempt total; keeping the maximum lets
                        ' the next helper cap its exempt part against what this week already
                        ' exempted.
                        EXN = Math.Max(EXN, VALORES(3))
                        'Determinar y Transferir Exento
                        Monto = VALORES(1)
                        ' When the exempt part reaches the remaining budget, only the remainder is
                        ' credited as exempt, the budget drops to 0, and PGR1 is not increased in
                        ' this branch.
                        If Monto >= TopeHrsDobles Then
                            .Item("EX10").Total += TopeHrsDobles
                            .Item("10").Exento += TopeHrsDobles
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            TopeHrsDobles = 0
                        Else
                            .Item("EX10").Total += VALORES(1)
                            .Item("PGR1").Total += VALORES(2)
                            .Item("10").Exento += VALORES(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            ' Otherwise the whole exempt part is credited, the taxable part goes
                            ' to PGR1, and the budget shrinks by the exempt amount without going
                            ' below 0.
                            TopeHrsDobles = TopeHrsDobles - VALORES(1)
                            TopeHrsDobles = IIf(TopeHrsDobles <= 0, 0, TopeHrsDobles)
                        End If

                        'Horas Extras Triples
                        VALORES2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, J.HorasExtraTriples)
                        'Acreditamos
                        .Item("11").Cap1 += J.HorasExtraTriples
                        ' Triple hours carry no exemption: their whole pay is added to PGR1, and
                        ' the concept's Exento is set back to 0 on every week.
                        .Item("11").Total += VALORES2(0)
                        .Item("PGR1").Total += VALORES2(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        'Festivos
                        VALORES5 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, J.FestivoActual, 0, semana, EXN)
                        'Acreditamos
                        .Item("17").Cap1 += J.FestivoActual
                        .Item("17").Total += VALORES5(0)
                        EXN = Math.Max(EXN, VALORES5(3))
                        'Determinar y Transferir Exento
                        Monto = VALORES5(1)
                        ' Holidays draw on the budget the double hours left, following the same
                        ' two branches.
                        If Monto >= TopeHrsDobles Then
                            .Item("EX17").Total += TopeHrsDobles
                            .Item("17").Exento += TopeHrsDobles
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            TopeHrsDobles = 0
                        Else
                            .Item("EX17").Total += VALORES5(1)
                            .Item("PGR1").Total += VALORES5(2)
                            .Item("17").Exento += VALORES5(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            TopeHrsDobles = TopeHrsDobles - VALORES5(1)
                            TopeHrsDobles = IIf(TopeHrsDobles <= 0, 0, TopeHrsDobles)
                        End If

                        'Descanso
                        VALORES3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, J.DescansoActuales, 0, semana, EXN)
                        'Acreditamos
                        .Item("18").Cap1 += J.DescansoActuales
                        .Item("18").Total += VALORES3(0)
                        EXN = Math.Max(EXN, VALORES3(3))
                        'Determinar y Transferir Exento
                        Monto = VALORES3(1)
                        ' Rest days use whatever budget remains after doubles and holidays; once
                        ' it is 0, any amount takes the first branch and adds nothing exempt.
                        If Monto >= TopeHrsDobles Then
                            .Item("EX18").Total += TopeHrsDobles
                            .Item("18").Exento += TopeHrsDobles
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            TopeHrsDobles = 0
                        Else
                            .Item("EX18").Total += VALORES3(1)
                            .Item("PGR1").Total += VALORES3(2)
                            .Item("18").Exento += VALORES3(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            TopeHrsDobles = TopeHrsDobles - VALORES3(1)
                            TopeHrsDobles = IIf(TopeHrsDobles <= 0, 0, TopeHrsDobles)
                        End If
                        'Horas Extras Dobles Fijas
                        VALORES4 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, J.HorasExtra_fijas, 0, CInt(semana), EXN)
                        'Acreditamos
                        .Item("10C").Cap1 += J.HorasExtra_fijas
                        .Item("10C").Total += VALORES4(0)
                        .Item("EX10").Total += VALORES4(1)
                        .Item("PGR1").Total += VALORES4(2)
                        .Item("10C").Exento += VALORES4(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                        EXN = Math.Max(EXN, VALORES4(3))
                        ' Setting lastSemana here means EXN resets at the next week that differs
                        ' from the last processed week.
                        lastSemana = J.Semana
                    End If
                Next
                'Transferir los Exentos
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple hours are paid at the daily wage over 8 hours times 3: a wage of 240 gives 90 an
    ''' hour, and 10 hours give 900. Index 1 stays 0, so nothing is exempt, and zero or negative
    ''' hours return an all-zero array. If an error occurs, Nothing is returned and the caller's
    ''' indexing fails inside its own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim VAL(0 To 3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    VAL(0) = ((.SueldoDiario / 8) * 3) * (Horas)
                    VAL(2) = VAL(0)
                    VAL(2) = VAL(0)
                End If
            End With
            Return VAL
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours are paid at the daily wage over 8 times 2, and the exempt cap Tope is five
    ''' minimum wages times nExentos. For example, wage 400, minimum 200, nExentos 1 and 9 hours
    ''' give pay 900 and Tope 1000. Half the pay, 450, is then exempt and 450 is taxable, and the
    ''' running total becomes AcumEx+450. Index 4 is never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim VAL(0 To 4) As Double
        Try
            With mTRABAJADOR
                Dim mPERIODOC As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODOC)
                    Dim Tope As Double = SalMin * 5 * nExentos
                    VAL(0) = ((.SueldoDiario / 8) * 2) * (Horas)
                    ' A worker earning no more than the minimum wage has the whole pay treated as
                    ' exempt, and the taxable part stays 0.
                    If .SueldoDiario <= SalMin Then
                        VAL(1) = VAL(0) : VAL(3) = VAL(0)
                    Else
                        ' Above the minimum wage, half the pay is exempt up to Tope, and anything
                        ' beyond Tope is taxable.
                        If VAL(0) / 2 <= Tope Then
                            VAL(1) = VAL(0) / 2 : VAL(2) = VAL(0) / 2 : VAL(3) = VAL(0) / 2
                        Else
                            VAL(1) = Tope : VAL(2) = VAL(0) - Tope : VAL(3) = Tope
                        End If
                    End If
                    ' This caps the running total at Tope: with AcumEx 700 and 450 new exempt, the
                    ' sum of 1150 exceeds 1000, so only 300 stays exempt and index 3 becomes 1000.
                    ' The taxable part is not changed by this step.
                    If AcumEx + VAL(3) > Tope Then
                        VAL(1) = Tope - AcumEx
                        If VAL(1) < 0 Then VAL(1) = 0
                        VAL(3) = Tope
                    Else
                        VAL(3) = AcumEx + VAL(3)
                    End If

                End If
            End With
            Return VAL
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as double hours, but the hourly rate is the daily wage over 7 times 2, so 350
    ''' gives 100 an hour. Tope is fixed at five minimum wages, whatever nExentos is passed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim VAL(0 To 4) As Double
        Try
            With mTRABAJADOR
                Dim mPERIODOC As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODOC)
                    Dim Tope As Double = SalMin * 5
                    VAL(0) = ((.SueldoDiario / 7) * 2) * (Horas)
                    If .SueldoDiario <= SalMin Then
                        VAL(1) = VAL(0) : VAL(3) = VAL(0)
                    Else
                        If VAL(0) / 2 <= Tope Then
                            VAL(1) = VAL(0) / 2 : VAL(2) = VAL(0) / 2 : VAL(3) = VAL(0) / 2
                        Else
                            VAL(1) = Tope : VAL(2) = VAL(0) - Tope : VAL(3) = Tope
                        End If
                    End If
                    If AcumEx + VAL(3) > Tope Then
                        VAL(1) = Tope - AcumEx
                        If VAL(1) < 0 Then VAL(1) = 0
                        VAL(3) = Tope
                    Else
                        VAL(3) = AcumEx + VAL(3)
                    End If

                End If
            End With
            Return VAL
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days are paid at twice the daily wage per day, and Tope is five minimum wages times
    ''' nExentos. The exempt split and the capping against AcumEx follow the double-hours rules.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim VAL(0 To 4) As Double
        Try
            With mTRABAJADOR
                Dim mPERIODOC As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODOC)
                    Dim Tope As Double = SalMin * 5 * nExentos
                    VAL(0) = (.SueldoDiario * 2) * (Dias)
                    If .SueldoDiario <= SalMin Then
                        VAL(1) = VAL(0) : VAL(3) = VAL(0)
                    Else
                        If VAL(0) / 2 <= Tope Then
                            VAL(1) = VAL(0) / 2 : VAL(2) = VAL(0) / 2 : VAL(3) = VAL(0) / 2
                        Else
                            VAL(1) = Tope : VAL(2) = VAL(0) - Tope : VAL(3) = Tope
                        End If
                    End If
                    If AcumEx + VAL(3) > Tope Then
                        VAL(1) = Tope - AcumEx
                        If VAL(1) < 0 Then VAL(1) = 0
                        VAL(3) = Tope
                    Else
                        VAL(3) = AcumEx + VAL(3)
                    End If
                End If
            End With
            Return VAL
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holidays are paid at twice the daily wage per day; the nExentos passed in is replaced by the
    ''' day count before Tope is computed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim VAL(0 To 4) As Double
        Try
            With mTRABAJADOR
                Dim mPERIODOC As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODOC)
                    ' A fractional day count is rounded up: 1.5 days give 2 and 2 days stay 2, so
                    ' with a minimum wage of 200 Tope becomes 2000.
                    nExentos = IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias)))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim Tope As Double = SalMin * 5 * nExentos
                    VAL(0) = (.SueldoDiario * 2) * (Dias)
                    If .SueldoDiario <= SalMin Then
                        VAL(1) = VAL(0) : VAL(3) = VAL(0)
                    Else
                        If VAL(0) / 2 <= Tope Then
                            VAL(1) = VAL(0) / 2 : VAL(2) = VAL(0) / 2 : VAL(3) = VAL(0) / 2
                        Else
                            VAL(1) = Tope : VAL(2) = VAL(0) - Tope : VAL(3) = Tope
                        End If
                    End If
                    If AcumEx + VAL(3) > Tope Then
                        VAL(1) = Tope - AcumEx
                        If VAL(1) < 0 Then VAL(1) = 0
                        VAL(3) = Tope
                    Else
                        VAL(3) = AcumEx + VAL(3)
                    End If
                End If
            End With
            Return VAL
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The captured amount is taken as the total when Capturado is set; it is fully
                ' taxable.
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 days are paid at the daily wage, and Cap2 is then added on top. Wage
                    ' 300, Cap1 3 and Cap2 100 give 1000. When Cap1 is 0, Cap2 is added onto
                    ' whatever Total already held.
                    If .Item("12").Cap1 <> 0 Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same rule as the salary advance: Cap1 days at the daily wage plus Cap2,
                    ' fully taxable.
                    If .Item("13").Cap1 <> 0 Then .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is the taxable part and Cap2 the exempt part; both default to 0 when not
                ' captured.
                Dim imss, inf As Double
                If .Item("14").Cap1 <> 0 Then imss = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then inf = .Item("14").Cap2
                ' Cap1 800 and Cap2 200 give a Total of 1000, with 800 added to PGR1 and 200 added
                ' to EXEN.
                .Item("14").Total = (imss + inf)
                .Item("PGR1").Total += imss
                .Item("EXEN").Total += inf
                .Item("14").Exento = inf
                .Item("14").Gravado = imss
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured row with Cap1 of 0 gets a Total of 0. Every other case pays Cap1
                ' times twice the daily wage, and Cap2 is added afterwards. Wage 300, Cap1 1 and
                ' Cap2 50 give 650.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 days at the daily wage plus Cap2, all taxable, following the same
                    ' pattern as the salary advance.
                    If .Item("16").Cap1 <> 0 Then .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 becomes the Total unconditionally, whether or not the row was captured,
                    ' and the whole amount is taxable.
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
End Class
