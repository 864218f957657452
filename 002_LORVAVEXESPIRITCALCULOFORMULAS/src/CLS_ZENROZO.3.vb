' Computes several perception concepts of one worker's payroll for one period by reading and
' writing items of a shared concept collection keyed by text codes: Sunday premium (19), vacation
' pay (20), vacation premium (21 and its three variants), productivity award (22) and other
' perceptions (29). Each method fills an item's Total and splits it into Exento and Gravado.
' Concept 19 and the variants of 21 also post the exempt part to their EX item and add it to the
' running EXEN total, and some branches add the excess to PGR1, so these accumulators depend on
' how many times and in what order the methods are called. The vacation premium reads concepts 20
' and 20A, so vacation pay must be computed first, and the entry method for 21 picks a variant
' from a global parameter. Exemption limits come from GetSalarioMinimo_ and, when an annual
' collection is passed, from the year-to-date AcumuladoAnual of EX21.
Imports System.Windows.Forms

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

#Region " Percepciones "

    ''' <summary>
    ''' Sunday premium. The amount comes from the first capture field that is set, checked in the
    ''' order Cap3, Cap2, Cap1, and the exempt part is capped per Sunday by the GetSalarioMinimo_
    ''' value. The function value is never assigned, so the results exist only in the concept items.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim r1 As Double = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        r1 = .Item("DVIG").Total - .Item("DAUS").Total

                        ' When the DVIG and DAUS totals are equal, the method returns before any
                        ' write, so EX19 is not added to EXEN either.
                        If r1 = 0 Then Exit Function

                        ' Only an item with a capture field or the Capturado flag is computed.
                        ' Otherwise its totals are left alone and only the closing EXEN addition
                        ' runs, adding whatever EX19 already holds.
                        If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 _
                            Or .Item("19").Capturado = True) Then

                            ' With Cap3 set, Cap2 is the Sunday count and Cap3 is the rate applied
                            ' to the daily salary in place of the PrimaDominical parameter; for
                            ' example, Cap2 2, salary 300 and Cap3 0.25 give a total of 150.
                            If .Item("19").Cap3 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                                Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' The exempt ceiling is the GetSalarioMinimo_ value per Sunday.
                                ' With a value of 100 and Cap2 2, the limit is 200, so a total of
                                ' 150 is wholly exempt, while a total of 260 gives Exento 200 and
                                ' Gravado 60 and adds 60 to PGR1.
                                If .Item("19").Total > r_max_exe * .Item("19").Cap2 Then
                                    .Item("EX19").Total = r_max_exe * .Item("19").Cap2
                                    .Item("PGR1").Total += .Item("19").Total - r_max_exe * .Item("19").Cap2
                                    .Item("19").Exento = r_max_exe * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap2 <> 0 Then
                                    ' Cap2 on its own is the Sunday count at the configured
                                    ' PrimaDominical rate, with the same per-Sunday ceiling.
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > r_max_exe * .Item("19").Cap2 Then
                                        .Item("EX19").Total = r_max_exe * .Item("19").Cap2
                                        .Item("PGR1").Total += .Item("19").Total - r_max_exe * .Item("19").Cap2
                                        .Item("19").Exento = r_max_exe * .Item("19").Cap2
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                ' Cap1 is also a Sunday count, but only this branch applies the
                                ' parameter exclusions and the rest-day check.
                                ElseIf .Item("19").Cap1 <> 0 Then

                                    ' Each exclusion list is comma-delimited text searched for the
                                    ' key wrapped in commas, so key 1 does not match 12; an entry
                                    ' matches only if commas surround it, including the first and
                                    ' last entries. Any match returns early and skips the EXEN
                                    ' addition.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                                    ' Workers whose first or second rest day is DOMINGO get no
                                    ' premium from Cap1, and the early return again skips EXEN.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" _
                                        Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" _
                                        Then Exit Function

                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > r_max_exe * .Item("19").Cap1 Then
                                        .Item("EX19").Total = r_max_exe * .Item("19").Cap1
                                        .Item("PGR1").Total += .Item("19").Total - r_max_exe * .Item("19").Cap1
                                        .Item("19").Exento = r_max_exe * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If

                        ' EXEN accumulates across calls, so calling this twice for the same period
                        ' counts the EX19 share twice.
                        .Item("EXEN").Total += .Item("EX19").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever items were
            ' written before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay, fully taxable. A captured item uses Cap1 as days times the daily salary, or
    ''' else Cap2 as a fixed amount; an uncaptured item takes its days from the DVAC total. When
    ''' neither applies, the existing Total is kept.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copying the captured days keeps DVAC in step with what was paid.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' Cap1 records the days paid so that p_21_PRIMA_VACACIONAL_PROPORCIONAL_
                        ' can add them to the 20A days.
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    ' No exemption applies, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Entry point for the vacation premium. A captured item is computed here with its own
    ''' exemption split. An uncaptured item is handed to the variant named by TipoPrimaVacacional
    ''' (P, A or C), and any other value leaves concept 21 untouched. EXEN is updated by the three
    ''' variants, not by the captured path of this method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The exempt ceiling is fifteen times the GetSalarioMinimo_ value, for
                        ' example 15 × 100 = 1500.
                        Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then
                            ' Cap1 is a day count paid at the worker's f_pvaca percentage of the
                            ' daily salary, for example 10 days × 300 × 25 / 100 = 750; Cap2 is a
                            ' fixed amount.
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    Dim r_max_exe_anual As Double = 0

                                    ' With an annual collection, the ceiling is reduced by what
                                    ' EX21 has already exempted this year, except in the year's
                                    ' first period, where the full ceiling applies.
                                    If mPERIODO.IsAnioInicio Then
                                        r_max_exe_anual = r_max_exe
                                    ElseIf r_max_exe.ToString = .AcumuladoAnual.ToString Then
                                        r_max_exe_anual = 0
                                    Else
                                        r_max_exe_anual = r_max_exe - .AcumuladoAnual
                                    End If

                                    ' Clamping at zero keeps an over-used ceiling from producing a
                                    ' negative exemption.
                                    If r_max_exe_anual < 0 Then r_max_exe_anual = 0

                                    ' With a 1500 ceiling and 1000 already exempted, 500 remains.
                                    ' A total of 400 is then all exempt, while a total of 750
                                    ' gives Exento 500 and Gravado 250 and adds 250 to PGR1.
                                    If r_max_exe_anual > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf r_max_exe_anual > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = r_max_exe_anual
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - r_max_exe_anual
                                        mCONCEPTOS.Item("21").Exento = r_max_exe_anual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        ' With nothing left of the ceiling, the whole total is
                                        ' taxed, and EX21 and Exento are set to 0.01 rather than
                                        ' zero.
                                        mCONCEPTOS.Item("EX21").Total = 0.01
                                        mCONCEPTOS.Item("21").Exento = 0.01
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                                    End If
                                End With
                            Else
                                ' Without annual data, only the per-call ceiling applies.
                                If r_max_exe > .Item("21").Total And .Item("21").Total >= 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - r_max_exe
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = r_max_exe
                                    .Item("21").Exento = r_max_exe
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        Else
                            ' The variant is chosen by the global parameter; each variant reads
                            ' the same collections and adds EX21 to EXEN itself.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation premium: a percentage of the vacation pay already held in concepts 20
    ''' and 20A, so p_20_VACACIONES_ must run before this. Capture fields take precedence in the
    ''' order Cap1, Cap2, Cap3, and every path ends with one EXEN addition.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2

                            ' Cap3 is a percentage of 20 plus 20A; for example, 3000 + 0 at 25
                            ' gives 750.
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                            ' With no capture field set, the captured total becomes zero.
                            ElseIf .Item("21").Cap2 = 0 Then
                                .Item("21").Total = 0
                            End If
                        Else
                            ' When the item is not captured, the worker's f_pvaca percentage
                            ' applies to the vacation pay, and Cap1 records the combined days of
                            ' both vacation items.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' This uses the same year-to-date ceiling rule as the captured path of
                        ' p_21_PRIMA_VACACIONAL_, including the text equality test and the 0.01
                        ' fallback.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim r_max_exe_anual As Double = 0

                                If mPERIODO.IsAnioInicio Then
                                    r_max_exe_anual = r_max_exe
                                ElseIf r_max_exe.ToString = .AcumuladoAnual.ToString Then
                                    r_max_exe_anual = 0
                                Else
                                    r_max_exe_anual = r_max_exe - .AcumuladoAnual
                                End If

                                If r_max_exe_anual < 0 Then r_max_exe_anual = 0

                                If r_max_exe_anual > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf r_max_exe_anual > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = r_max_exe_anual
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - r_max_exe_anual
                                    mCONCEPTOS.Item("21").Exento = r_max_exe_anual
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0.01
                                    mCONCEPTOS.Item("21").Exento = 0.01
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                                End If
                            End With
                        Else
                            If r_max_exe > .Item("21").Total And .Item("21").Total >= 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - r_max_exe
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = r_max_exe
                                .Item("21").Exento = r_max_exe
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' No path returns early here, so EXEN grows by EX21 exactly once per call.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium: pays f_vaca days at the f_pvaca percentage only in the payment
    ''' window that contains the worker's anniversary in the period year. The window, and whether it
    ''' applies this period, come from Frecuencia_PrimaVac. Outside the window, concept 21 keeps its
    ''' previous values, though EX21 is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim f_pago_vac_ini As Date
            Dim f_pago_vac_fin As Date
            Dim f_ini_per_vac As Date
            Dim mAplicaFechaPagoVac As Boolean = False
            Dim n_aniv As Double = 0
            Dim v_vacaciones As Integer = 0
            Dim v_prima_vacacional As Integer = 0

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' The anniversary base is FechaIngreso, or FechaAlta when FechaIngreso is
                        ' unset, which means it holds the default Date.
                        Dim FechaCalculo As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' In a period year that is not a leap year, a 29 February hire date moves
                        ' to 28 February so the anniversary date below is a valid date.
                        If Not mPERIODO.IsBisiesto And FechaCalculo.Day.ToString = "29" And FechaCalculo.Month.ToString = "2" Then FechaCalculo = FechaCalculo.AddDays(-1)

                        ' This year's anniversary in the period year. It and the month window
                        ' below are built as dates, so no culture's date format is assumed.
                        f_ini_per_vac = New Date(mPERIODO.Ejercicio, FechaCalculo.Month, FechaCalculo.Day)

                        ' PA uses the current period as the window and always applies.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            f_pago_vac_ini = mPERIODO.FechaInicial
                            f_pago_vac_fin = mPERIODO.FechaFinal

                            mAplicaFechaPagoVac = True

                        ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            ' IM and FM use the whole accumulation month, from day 1 to Dias_Mes,
                            ' but apply only in the month's first period (IM) or last period (FM),
                            ' so the premium is paid once per month window.
                            f_pago_vac_ini = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                            f_pago_vac_fin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mAplicaFechaPagoVac = True
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mAplicaFechaPagoVac = True

                        End If

                        v_vacaciones = mTRABAJADOR.f_vaca
                        v_prima_vacacional = mTRABAJADOR.f_pvaca

                        ' The premium is paid only when the base date is before the window start
                        ' and this year's anniversary falls inside the window. For example, with
                        ' FM and an anniversary on the 10th of the accumulation month, the month's
                        ' last period pays it; a worker whose base date lies inside the window
                        ' itself is skipped.
                        If mAplicaFechaPagoVac _
                            And FechaCalculo < f_pago_vac_ini _
                            And f_pago_vac_ini <= f_ini_per_vac And f_pago_vac_fin >= f_ini_per_vac Then

                            n_aniv = DateDiff(DateInterval.Day, FechaCalculo, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            n_aniv = Decimal.Truncate(n_aniv)
                            n_aniv += 1

                            ' Example: 12 days, salary 300 and 25 percent give 12 × 300 × 0.25 =
                            ' 900.
                            .Item("21").Total = v_vacaciones * mTRABAJADOR.SueldoDiario * (v_prima_vacacional / 100)
                            .Item("21").Cap1 = v_vacaciones

                            ' For one company key, the total is replaced by a daily share (Total /
                            ' 365, kept in Cap3) times a day count. In Visual Basic a Boolean
                            ' converts to -1 or 0, so n And True keeps n and n And False gives 0,
                            ' which makes the amount zero when the anniversary falls after the
                            ' period end.
                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                .Item("21").Cap3 = .Item("21").Total / 365

                                Dim n As Long = DateDiff(DateInterval.Day, New Date(2014, 1, 16), f_ini_per_vac)
                                Dim mResidentes As Integer = n And (mPERIODO.FechaFinal >= f_ini_per_vac)
                                .Item("21").Total = .Item("21").Cap3 * mResidentes

                            End If

                            ' The year-to-date ceiling works as in the other variants, but here
                            ' the partially exempt branch adds nothing to PGR1.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    Dim r_max_exe_anual As Double = 0

                                    If mPERIODO.IsAnioInicio Then
                                        r_max_exe_anual = r_max_exe
                                    ElseIf r_max_exe.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                        r_max_exe_anual = 0
                                    Else
                                        r_max_exe_anual = r_max_exe - .AcumuladoAnual
                                    End If

                                    If r_max_exe_anual < 0 Then r_max_exe_anual = 0

                                    If r_max_exe_anual > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf r_max_exe_anual > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = r_max_exe_anual
                                        mCONCEPTOS.Item("21").Exento = r_max_exe_anual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf r_max_exe_anual = 0 Then
                                        ' A used-up ceiling still records 0.01 as exempt, and
                                        ' Gravado is the total minus that 0.01.
                                        mCONCEPTOS.Item("EX21").Total = 0.01
                                        mCONCEPTOS.Item("21").Exento = 0.01
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End With
                            Else
                                ' Without annual data, the single ceiling caps Exento and the
                                ' excess goes to PGR1.
                                If .Item("21").Total > r_max_exe Then
                                    .Item("EX21").Total = r_max_exe
                                    .Item("PGR1").Total += .Item("21").Total - r_max_exe
                                    .Item("21").Exento = r_max_exe
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If

                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium: values come only from capture fields. With both Cap1 and Cap2
    ''' set, Cap1 is days and Cap2 is the percentage of the daily salary; otherwise Cap3 is the
    ''' amount. When the item is not captured and Cap3 is zero, the existing Total is split as it
    ''' stands, and this variant never touches PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim r_max_exe As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Cap3 alone is enough to enter this branch, even without the Capturado
                        ' flag.
                        If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                            If .Item("21").Cap1 <> 0 And .Item("21").Cap2 <> 0 Then
                                ' For example, Cap1 10 and Cap2 30 with a salary of 300 give 10 ×
                                ' 300 × 0.30 = 900.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                Dim r_max_exe_anual As Double = 0

                                ' There is no text equality test here. The remainder is clamped at
                                ' zero, and when it does not exceed the total, Exento takes the
                                ' remainder, which may be 0.
                                If mPERIODO.IsAnioInicio Then
                                    r_max_exe_anual = r_max_exe
                                Else
                                    r_max_exe_anual = r_max_exe - .AcumuladoAnual
                                End If

                                If r_max_exe_anual < 0 Then r_max_exe_anual = 0

                                If r_max_exe_anual > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = r_max_exe_anual
                                    mCONCEPTOS.Item("21").Exento = r_max_exe_anual
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End With
                        Else
                            ' Without annual data, a negative total falls to the else branch and
                            ' gets the full ceiling as Exento.
                            If r_max_exe > .Item("21").Total And .Item("21").Total >= 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = r_max_exe
                                .Item("21").Exento = r_max_exe
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' Every path reaches this line, so EXEN grows by EX21 once per call.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Productivity award, fully taxable. When captured, Cap1 is the amount; otherwise the Total
    ''' already present is kept and split.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                End If

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Other perceptions follow the same rule as concept 22: Cap1 is the captured amount and
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


#End Region


End Class
