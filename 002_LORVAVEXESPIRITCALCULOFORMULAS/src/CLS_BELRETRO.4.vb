' Computes payroll perception concepts for one worker and period by writing into the shared
' concept collection `mCONCEPTOS`. Each concept's `Total` comes from captured values (`Capturado`,
' `Cap1`–`Cap3`) or from worker and period data, and is then split into `Exento` and `Gravado`.
' Taxable amounts are added to the running `PGR1` concept, and the vacation-premium exempt part is
' added to `EXEN`, so call order matters where one concept reads another, as the premium does with
' concepts 20 and 20A. `p_21_PRIMA_VACACIONAL_` dispatches to the proportional, anniversary or
' captured variant according to `gPARAMS02.TipoPrimaVacacional`. Every method reports errors in a
' message box and then returns normally, so one failing concept does not stop the caller.
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO
#Region " Percepciones "
    ''' <summary>
    ''' Entry point for the vacation premium (concept 21); it declares no return type, so callers
    ''' get Nothing and see results only through the collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' An exception, such as a missing concept key in `.Item`, is shown to the user and
        ' swallowed, so values written before the failure remain in the collection.
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


                ' Exempt ceiling: 15 times the daily UMA when the concept is flagged `Exento_UMA`,
                ' otherwise 15 times the daily minimum wage; e.g. a daily UMA of 100 gives 1500.
                Dim SMT As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Captured path: `Cap1` is treated as a number of days priced at the daily salary
                ' times the premium percentage; e.g. 6 × 500 × 25/100 = 750. Otherwise `Cap2` is a
                ' fixed amount, and with neither the total is zero.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' Splits a captured total against the per-period ceiling only, without looking
                    ' at the yearly accumulation; e.g. a ceiling of 1500 and a total of 750 make
                    ' all 750 exempt. This branch writes `EX21` but leaves `PGR1` and `EXEN`
                    ' untouched.
                    If .Item("21").Total <> 0 Then
                        If SMT > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = SMT
                            .Item("21").Exento = SMT
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Non-captured path: the variant is chosen by a one-letter parameter, "P", "A"
                    ' or "C"; any other value leaves concept 21 as it is.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, _
                                                                oPERIODO, _
                                                                mCONCEPTOS, _
                                                                oCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, _
                                                                oPERIODO, _
                                                                mCONCEPTOS, _
                                                                oCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, _
                                                                oPERIODO, _
                                                                mCONCEPTOS, _
                                                                oCONCEPTOSANUALES)
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional variant: the premium is a percentage of what concepts 20 and 20A already hold,
    ''' so those must be computed earlier in the run.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim Proporcional As Double

                ' Same ceiling as the dispatcher: 15 daily UMA or 15 daily minimum wages.
                Dim SMT As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' When reached from the dispatcher the concept is not captured, so this branch
                ' applies only to direct calls or to the delegation from the anniversary variant.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' `Cap3` is read as a percentage of the combined 20 and 20A totals; e.g.
                        ' (3000 + 0) × 10/100 = 300.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Default calculation: (3000 + 0) × 25/100 = 750 with 20 at 3000, 20A at 0 and
                    ' a 25 percent premium. `Cap1` then records the combined `Cap1` of 20 and 20A.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (oTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, the exemption is limited to what remains of the
                ' yearly ceiling after the `EX21` amounts accumulated so far this year.
                If Not oCONCEPTOSANUALES Is Nothing Then
                    mCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
                    ' In the first period of the year the full ceiling is available, regardless of
                    ' any stored accumulation.
                    If oPERIODO.IsAnioInicio Then
                        Proporcional = SMT
                    Else
                        ' Equality is tested on the text form of both numbers, so values that
                        ' print identically give zero remaining; otherwise the remainder is the
                        ' difference, e.g. 1500 − 900 = 600.
                        If SMT.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                            Proporcional = 0
                        Else
                            Proporcional = SMT - mCONCEPTO.AcumuladoAnual
                        End If
                    End If

                    ' An accumulation above the ceiling would make the remainder negative; it is
                    ' clamped to zero.
                    If Proporcional < 0 Then Proporcional = 0

                    ' The remainder covers the whole premium: all of it is exempt; e.g. 600
                    ' available against 400 gives 400 exempt and 0 taxable.
                    If Proporcional > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Partial cover: the remainder is exempt and the excess is taxable and
                        ' added to `PGR1`; e.g. a total of 800 with 600 available gives 600 exempt
                        ' and 200 taxable.
                        If Proporcional > 0 Then
                            .Item("EX21").Total = Proporcional
                            .Item("PGR1").Total += (.Item("21").Total - Proporcional)
                            .Item("21").Exento = Proporcional
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' Nothing remains: 0.01 is recorded as exempt while the whole total
                            ' stays taxable, and no amount is added to `PGR1` here.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total
                        End If

                    End If
                Else
                    '' +++++++++INCORPORAR LOGICA PARA SEPARAR EXCENTO DE GRAVADO ++++++++++++
                    If SMT > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - SMT)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SMT
                        .Item("21").Exento = SMT
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                    '' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                End If
                ' Adds this concept's exempt amount to the running exempt total; it runs on every
                ' path that reaches it, so calling the method twice in a period adds it twice.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary variant: the premium is paid only in the period or month containing the worker's
    ''' anniversary date in the current fiscal year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim Proporcional As Double
                Dim n As Double = 0
                Dim ArtVac As Integer = 0
                Dim PorcPrimaVac As Integer = 0
                Dim v_fecha As DateTime
                Dim AniversarioTexto As String
                Dim fecha_ini As Date
                Dim fecha_fin As Date

                ' Becomes True only when the configured frequency allows recording in this period;
                ' it gates the whole premium calculation below.
                Dim SeregistraExcento As Boolean = False

                ' Workers of company "003" with factor category "S" use the proportional
                ' calculation instead, which also does its own `EXEN` accumulation.
                If oTRABAJADOR.ClaveCompania.Trim = "003" And oTRABAJADOR.CategoriaFactor = "S" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, _
                                                   oPERIODO, _
                                                   mCONCEPTOS, _
                                                   oCONCEPTOSANUALES)
                Else

                    Dim SMT As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                    ' Uses `FechaIngreso` unless it holds the default date, in which case
                    ' `FechaAlta`; `IIf` evaluates both arguments before choosing.
                    v_fecha = IIf(oTRABAJADOR.FechaIngreso = Nothing, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
                    ' A 29 February start date is moved to 28 February in non-leap fiscal years so
                    ' that the anniversary text below stays a valid date.
                    If Not oPERIODO.IsBisiesto And v_fecha.Day.ToString = "29" And v_fecha.Month.ToString = "2" Then
                        v_fecha = v_fecha.AddDays(-1)
                    End If
                    ' Builds the anniversary as day/month/fiscal year text, e.g. a 15 March start
                    ' in 2024 gives "15/3/2024"; `CDate` parses it under the current culture, so a
                    ' day-first format is assumed.
                    AniversarioTexto = v_fecha.Day.ToString & "/" & v_fecha.Month.ToString & "/" & oPERIODO.Ejercicio.ToString.Trim


                    ' "PA": the window is the period itself, and the exemption can be recorded in
                    ' any period.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        fecha_ini = oPERIODO.FechaInicial
                        fecha_fin = oPERIODO.FechaFinal
                        SeregistraExcento = True
                    End If
                    ' "IM" or "FM": the window is the whole accumulation month, e.g. month 3 of
                    ' 2024 with 31 days gives 1/3/2024 to 31/3/2024. Recording happens only in the
                    ' month's first period for "IM" or its last period for "FM". With any other
                    ' frequency, nothing is recorded.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        fecha_ini = "1" & "/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio
                        fecha_fin = oPERIODO.Dias_Mes & "/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio
                        If oPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then SeregistraExcento = True
                        If oPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then SeregistraExcento = True
                    End If

                    ' Both factors are stored in Integers, so fractional vacation days or
                    ' percentages are rounded on assignment.
                    ArtVac = oTRABAJADOR.f_vaca
                    PorcPrimaVac = oTRABAJADOR.f_pvaca

                    ' Requires a start date before the window and an anniversary falling inside
                    ' it; otherwise concept 21 keeps its previous values.
                    If SeregistraExcento And v_fecha < fecha_ini And fecha_ini <= CDate(AniversarioTexto) And fecha_fin >= CDate(AniversarioTexto) Then
                        n = DateDiff(DateInterval.Day, v_fecha, oPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                        n = Decimal.Truncate(CDec(n))

                        n = n + 1

                        ' The premium is the vacation days × daily salary × percentage; e.g. 12 ×
                        ' 500 × 25/100 = 1500. `Cap1` records the days used.
                        .Item("21").Total = ArtVac * oTRABAJADOR.SueldoDiario * (PorcPrimaVac / 100)
                        .Item("21").Cap1 = ArtVac

                        ' Same yearly-ceiling split as the proportional variant, except that no
                        ' taxable excess is added to `PGR1` here.
                        If Not oCONCEPTOSANUALES Is Nothing Then
                            mCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
                            If oPERIODO.IsAnioInicio Then
                                Proporcional = SMT
                            Else
                                ' Compares the trimmed text forms of the ceiling and the
                                ' accumulation; equal text means nothing remains.
                                If SMT.ToString().Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                    Proporcional = 0
                                Else
                                    Proporcional = SMT - mCONCEPTO.AcumuladoAnual
                                End If
                            End If

                            If Proporcional < 0 Then Proporcional = 0

                            If Proporcional > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If Proporcional > 0 Then
                                    .Item("EX21").Total = Proporcional
                                    .Item("21").Exento = Proporcional
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf Proporcional = 0 Then
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            '' +++++++++INCORPORAR LOGICA PARA SEPARAR EXCENTO DE GRAVADO ++++++++++++
                            If SMT > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = SMT
                                .Item("21").Exento = SMT
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                            '' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        End If
                    End If


                    ' Adds whatever `EX21` holds to `EXEN`, also when the anniversary test above
                    ' did not pass in this period.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured variant: the premium comes from captured days or a captured amount, then is split
    ''' like the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim Proporcional As Double

                Dim SMT As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Runs when the concept is captured or `Cap3` holds an amount. Captured days in
                ' `Cap1` are priced as in the dispatcher, and `Cap2` is overwritten with the
                ' worker's premium percentage. Otherwise `Cap3` is the amount. When neither
                ' applies, `Total` keeps its previous value.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If


                ' Yearly-ceiling split without the text comparison or the 0.01 case: with zero
                ' remaining, the whole total becomes taxable and is added to `PGR1`; e.g. a total
                ' of 800 with 600 available gives 600 exempt and 200 added to `PGR1`.
                If Not oCONCEPTOSANUALES Is Nothing Then
                    mCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
                    If oPERIODO.IsAnioInicio Then
                        Proporcional = SMT
                    Else
                        Proporcional = SMT - mCONCEPTO.AcumuladoAnual
                    End If
                    If Proporcional < 0 Then Proporcional = 0

                    If Proporcional > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Proporcional
                        .Item("PGR1").Total += (.Item("21").Total - Proporcional)
                        .Item("21").Exento = Proporcional
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    If SMT > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - SMT)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SMT
                        .Item("21").Exento = SMT
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prior-year vacation premium (21A): the captured `Cap1` amount when captured, otherwise the
    ''' existing total, fully taxable and added to `PGR1`.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity award (22): the first non-zero of `Cap1`, `Cap2` and `Cap3` becomes the total;
    ''' if all are zero the existing total is kept. The whole amount is taxable and added to `PGR1`.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23: `Cap1` when captured, otherwise the existing total; fully taxable and added to
    ''' `PGR1`.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 follows the same first-non-zero rule over `Cap1`, `Cap2` and `Cap3` as concept
    ''' 22, with the total fully taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incentive (25): first non-zero captured value, or the existing total, fully taxable and
    ''' added to `PGR1`.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent aid (27): a captured monthly amount is prorated by the days worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim dias_lab As Double
                ' Days in the calendar month of the period start, e.g. 29 for February 2024; it is
                ' the divisor for the default case.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))


                ' Days worked: the sum of concepts DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP
                ' and DIASS, e.g. 15 + 0 + 0 + 0 − 1 = 14. These day concepts must be filled
                ' before this runs.
                dias_lab = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                dias_lab -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                ' The divisor depends on the worker: 30 for company "008", 15 for factor category
                ' "C", otherwise the month's days; e.g. 3000 / 30 × 14 = 1400. Without a capture,
                ' the existing total is kept.
                If .Item("27").Capturado Then
                    If oTRABAJADOR.ClaveCompania.Trim() = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * dias_lab
                    Else
                        If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * dias_lab
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / DiasMes) * dias_lab
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gasoline aid (27B): `Cap1` when captured, otherwise the existing total, fully taxable and
    ''' added to `PGR1`.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Transport aid (27D): reset to zero first, so only a captured `Cap1` produces an amount;
    ''' fully taxable and added to `PGR1`.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' School supplies (27E): reset to zero, then the captured `Cap1` if any; fully taxable and
    ''' added to `PGR1`.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Funeral aid (28): reset to zero, then the captured `Cap1` if any; fully taxable and added to
    ''' `PGR1`.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus (29): reset to zero, then the captured `Cap1` if any. It is fully taxable, but unlike
    ''' the concepts above it adds nothing to `PGR1`.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
 
#End Region

End Class
