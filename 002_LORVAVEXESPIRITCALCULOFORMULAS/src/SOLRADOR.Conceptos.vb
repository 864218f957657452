' Computes payroll concept amounts in a shared concept collection, keyed "19", "20", "20A", "21"
' and "22" to "25". Each method picks its inputs from the captured values Cap1/Cap2/Cap3, the
' worker's SueldoDiario and the global gPARAMS02 settings, then writes Total, Exento and Gravado
' on the concept. Every method adds its taxable part to "PGR1", and the Sunday and
' vacation-premium methods add their exempt part, kept in "EX19" or "EX21", to "EXEN", so those
' running totals grow with each call and nothing resets them here. The vacation-premium methods
' read the "20" and "20A" totals and Cap1 days, so the vacation methods must run first. Errors are
' shown in a message box and swallowed, which leaves any writes made before the failure in the
' collection.
Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Perfecto
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sunday premium: the capture mode is chosen by priority Cap3, then Cap2, then Cap1. Each
        ' mode's exempt ceiling is one GetSalarioMinimo_ value per Sunday counted (Cap2 or Cap1),
        ' and anything above that ceiling goes to PGR1.
        Try
            Dim mPrimaDomingo As Double
            With mCONCEPTOS
                ' The block is entered if any capture value is nonzero or Capturado is set. With
                ' Capturado set but all three values at zero, no inner branch runs and the Total
                ' of "19" is left as it was.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then
                    ' Cap3 acts as the premium factor and Cap2 as the number of Sundays. For
                    ' example, Cap2=2, SueldoDiario=300 and Cap3=0.25 give a Total of 150; with a
                    ' GetSalarioMinimo_ value of 200 the ceiling is 400, so all 150 is exempt.
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                        mPrimaDomingo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Only the part above the per-Sunday ceiling is taxable. The += on PGR1
                        ' adds to taxable amounts already collected by other concepts.
                        If .Item("19").Total > mPrimaDomingo * .Item("19").Cap2 Then
                            .Item("EX19").Total = mPrimaDomingo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - mPrimaDomingo * .Item("19").Cap2)
                            .Item("19").Exento = mPrimaDomingo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' With only Cap2 captured, the factor comes from gPARAMS02.PrimaDominical
                    ' instead of Cap3.
                    ElseIf .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        mPrimaDomingo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > mPrimaDomingo * .Item("19").Cap2 Then
                            .Item("EX19").Total = mPrimaDomingo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - mPrimaDomingo * .Item("19").Cap2)
                            .Item("19").Exento = mPrimaDomingo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Only this Cap1 path applies the worker-type, department, position and
                    ' rest-day exclusions; the Cap2 and Cap3 paths pay regardless of them.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The key is wrapped in commas, so the parameter list must be
                        ' comma-separated with a leading and trailing comma (e.g. ",A,B,") to
                        ' match its first and last entries and to avoid matching "1" inside "10".
                        ' Exit Function here also skips the EXEN addition at the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        ' Workers with Sunday as either rest day get no premium on the Cap1 path,
                        ' and EXEN is not updated for them either.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        mPrimaDomingo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > mPrimaDomingo * .Item("19").Cap1 Then
                            .Item("EX19").Total = mPrimaDomingo * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - mPrimaDomingo * .Item("19").Cap1)
                            .Item("19").Exento = mPrimaDomingo * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' This runs whether or not a branch set EX19, so it adds whatever EX19.Total
                ' already holds.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller carries on with partly
            ' updated totals.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation pay is days times SueldoDiario, with days taken from the first nonzero of Cap1,
        ' Cap2 and Cap3, falling back to the DVAC total. For example, Cap1=6 and SueldoDiario=250
        ' give 1500.
        Try
            With mCONCEPTOS
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    ' Only the Cap1 path copies its days into DVAC.Cap1.
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    ' The days used are stored back into Cap1, because the proportional premium
                    ' sums the Cap1 of "20" and "20A" as its day count.
                    .Item("20").Cap1 = .Item("DVAC").Total
                End If
                ' The whole amount is taxable. If no branch ran, the existing Total of "20" is
                ' still added to PGR1.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When Capturado is set, Cap1 days are paid at SueldoDiario and mirrored into DVAC.Cap1;
        ' otherwise the DVAC total is paid and recorded as Cap1.
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then  '---- si no viene en cero pq eso significa que solo es la conversion a quincenal del proporcional a quincena ---
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' In the zero-capture case, DVAC.Cap1 is set to the zero from Cap1.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Uncaptured: the DVAC total is paid as days at SueldoDiario. For example, 4
                    ' days at 250 give 1000.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                ' Fully taxable, like concept "20".
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perfecto
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured premium is Cap1 days times SueldoDiario times f_pvaca as a percentage; for
        ' example, 6 × 250 × 25/100 gives 375. In that branch the whole total is written as exempt
        ' on "21" and "EX21", and neither EXEN nor PGR1 is updated.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Then
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Exento = .Item("21").Total
                    .Item("EX21").Total = .Item("21").Total
                Else
                    'Comentarios: Aqui depende de la prima
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Perfecto
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The exempt ceiling mPrima15 is 15 times the GetSalarioMinimo_ value. It is reduced by
        ' the EX21 accumulated for the year when annual concepts are given.
        Try
            Dim mPrima15, mExento As Double
            With mCONCEPTOS
                mPrima15 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' When reached through p_21_PRIMA_VACACIONAL_, Capturado is False, so only the
                ' Else branch runs.
                If .Item("21").Capturado = True Then    '---- captura de percepcion prima vacacional ----
                    If .Item("21").Cap1 <> 0 Then   '---- prima vacacional capturada en dias ----
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then   '--- prima vacacional capturada en cuota diaria ----
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of the combined "20" and "20A" totals, so those
                        ' must already be computed.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' The premium is f_pvaca percent of this period's vacation pay. For example,
                    ' "20" at 1500 plus "20A" at 0 with f_pvaca 25 gives 375; the day count is the
                    ' sum of both Cap1 values.
                    .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                '---- checando exento y grava ----
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mExento = mPrima15
                        Else
                            ' Equality is tested on the formatted text of both numbers. A match
                            ' means the ceiling has been used up.
                            If mPrima15.ToString() = .AcumuladoAnual.ToString() Then
                                mExento = 0
                            Else
                                mExento = mPrima15 - .AcumuladoAnual
                            End If

                        End If
                        ' An overspent ceiling leaves no exemption rather than a negative one.
                        If mExento < 0 Then mExento = 0
                        ' There are three cases. If the remaining exemption covers the whole
                        ' total, all of it is exempt. If it covers only part, the rest goes to
                        ' PGR1; for example, a remaining 200 against 375 gives 200 exempt and 175
                        ' taxable. If nothing remains, see below.
                        If mExento > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mExento > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mExento
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mExento)
                            mCONCEPTOS.Item("21").Exento = mExento
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            ' With nothing left, 0.01 is recorded as exempt while Gravado is the
                            ' full Total, and PGR1 is not updated in this case.
                            mCONCEPTOS.Item("EX21").Total = 0.01
                            mCONCEPTOS.Item("21").Exento = 0.01
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                        End If
                    End With
                Else
                    ' Without annual data, the full mPrima15 applies to this call alone. A zero or
                    ' negative Total falls to the Else branch and is copied unchanged into exempt.
                    If mPrima15 < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mPrima15
                        .Item("PGR1").Total += (.Item("21").Total - mPrima15)
                        .Item("21").Exento = mPrima15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Whatever EX21 holds is added to EXEN on every path.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The premium is paid once, in a period whose window contains the worker's anniversary in
        ' the Ejercicio year, as f_vaca days at SueldoDiario times f_pvaca percent.
        Try
            Dim mFI_TRAB As Date
            Dim mProcede, mPeriodoEnAniversario As Boolean
            Dim mAniversarioActual, mAniversarioAnterior As String
            Dim mInicioAnioVac, mFinalAnioVac As Date
            Dim mMeses As Double
            Dim mVac As Double
            Dim n_vaca As Integer = 0
            Dim n_pvaca As Integer = 0
            Dim mExento, mPrima15 As Double

            mProcede = False
            With mCONCEPTOS
                mPrima15 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' FechaIngreso is used unless it is the default date, in which case FechaAlta is
                ' used. IIf evaluates both properties either way.
                mFI_TRAB = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A 29 February hire date is moved to 28 February in non-leap periods, so that the
                ' anniversary string built next is a valid date.
                If mPERIODO.IsBisiesto = False And mFI_TRAB.Day.ToString = "29" And mFI_TRAB.Month.ToString = "2" Then
                    mFI_TRAB = mFI_TRAB.AddDays(-1)
                End If


                ' The day/month/year text is later parsed with CDate, which follows the current
                ' culture, so this relies on day-first date order.
                mAniversarioActual = mFI_TRAB.Day.ToString + "/" + mFI_TRAB.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                '---- inicializandovariables -------
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then    '-----  pago anual es imposible que se pueda aplicar el anniversario --
                    mInicioAnioVac = mPERIODO.FechaInicial
                    mFinalAnioVac = mPERIODO.FechaFinal
                    mProcede = True

                ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mInicioAnioVac = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                    ' Dias_Mes serves as the last day of the month.
                    mFinalAnioVac = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mProcede = True
                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mProcede = True

                End If

                n_vaca = mTRABAJADOR.f_vaca
                n_pvaca = mTRABAJADOR.f_pvaca

                ' The premium is paid only if the hire date is before the window and the
                ' anniversary falls inside it. For example, hired 15/3/2018 with FM, Ejercicio
                ' 2024 and MesAcumula 3 gives the window 1/3 to 31/3/2024, which contains
                ' 15/3/2024, so the premium is paid at the month's last period.
                If mProcede = True And mFI_TRAB < mInicioAnioVac And mInicioAnioVac <= CDate(mAniversarioActual) And mFinalAnioVac >= CDate(mAniversarioActual) Then

                    mMeses = DateDiff(DateInterval.Day, mFI_TRAB, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mMeses = Convert.ToDouble(Decimal.Truncate(mMeses))
                    mMeses = mMeses + 1
                    ' For example, f_vaca 12, SueldoDiario 250 and f_pvaca 25 give 750, with Cap1
                    ' recording the 12 days.
                    .Item("21").Total = n_vaca * mTRABAJADOR.SueldoDiario * (n_pvaca / 100)

                    .Item("21").Cap1 = n_vaca

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                mExento = mPrima15
                            Else
                                ' Both numbers are trimmed text, and equality again means the
                                ' yearly ceiling is used up.
                                If mPrima15.ToString().Trim() = .AcumuladoAnual.ToString().Trim() Then
                                    mExento = 0
                                Else
                                    mExento = mPrima15 - .AcumuladoAnual
                                End If
                            End If
                            If mExento < 0 Then mExento = 0
                            If mExento > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mExento > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mExento
                                mCONCEPTOS.Item("21").Exento = mExento
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mExento = 0 Then
                                ' With no exemption left, 0.01 is recorded as exempt and Gravado
                                ' is the Total less 0.01.
                                mCONCEPTOS.Item("EX21").Total = 0.01
                                mCONCEPTOS.Item("21").Exento = 0.01
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End With
                    Else
                        ' Without annual data, the same single-call ceiling split as the
                        ' proportional method applies.
                        If mPrima15 < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mPrima15
                            .Item("PGR1").Total += (.Item("21").Total - mPrima15)
                            .Item("21").Exento = mPrima15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This runs even when the anniversary test failed, so any EX21 total already
                ' present is still added to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perfecto
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' When captured, the Total is Cap1 days times SueldoDiario times Cap2 as a percentage if
        ' both are set, or else the Cap3 amount. When not captured, the existing Total of "21" is
        ' kept and only the exempt split is done.
        Try
            Dim mPrima15, mExento As Double
            With mCONCEPTOS
                mPrima15 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then    '---- captura de percepcion prima vacacional ----
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then   '---- prima vacacional capturada en dias ----
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                'FORMULA AJUSTADA PARA CHECAR EL EXENTO EN EL MES 
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mExento = mPrima15
                        Else
                            ' There is no text comparison here; a used-up ceiling gives zero or a
                            ' negative value, clamped below.
                            mExento = mPrima15 - .AcumuladoAnual
                        End If
                        If mExento < 0 Then mExento = 0
                        ' Only two cases apply: fully exempt, or exempt up to the remainder with
                        ' the rest added to PGR1. A zero remainder therefore sends the whole total
                        ' to PGR1 and EX21 gets 0.
                        If mExento > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = mExento
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mExento)
                            mCONCEPTOS.Item("21").Exento = mExento
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End With
                Else
                    ' Without annual data, the single-call ceiling split is the same as in the
                    ' other premium methods.
                    If mPrima15 < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mPrima15
                        .Item("PGR1").Total += (.Item("21").Total - mPrima15)
                        .Item("21").Exento = mPrima15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt part is added to EXEN on every path.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The amount is the first nonzero of Cap1, Cap2 and Cap3, taken as money rather than days,
        ' and it is fully taxable.
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' If all captures are zero, the existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is a direct amount. Cap2 is prorated as a 30-day amount over the DNOM
                ' total; for example, Cap2=3000 with DNOM=15 gives 1500.
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If
                ' Fully taxable. When both captures are zero, the existing Total of "23" is kept
                ' and added.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This follows the same first-nonzero rule as concept "22", and the amount is fully
        ' taxable.
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' If all captures are zero, the existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FORMULA APROBADA 08-OCT-2014
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This follows the same first-nonzero rule as concept "22", and the amount is fully
        ' taxable.
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                ' If all captures are zero, the existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
