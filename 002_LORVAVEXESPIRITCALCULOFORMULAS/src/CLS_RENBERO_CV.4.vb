' Computes payroll concept amounts for vacations, the vacation premium and several bonuses and
' deductions, and splits each amount into an exempt part (Exento) and a taxable part (Gravado).
' Every function reads and writes entries of one concept collection, keyed by codes such as "20",
' "21" or "PGR1", so they share state only through that collection and the global parameters in
' gPARAMS02. Taxable amounts are added to the running "PGR1" total and exempt premium amounts to
' "EXEN", so each function should run once per calculation. The premium functions read the totals
' of "20" and "20A", so those must be computed first. Any exception is shown in a message box and
' then swallowed, so the calculation carries on with whatever values were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MinetraCore.v5._2._3._0
Imports MinetraLogic.v5._2._3._0
Imports Procnasa.v5._2._3._0
Imports System.Windows.Forms


Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "PRIMA VACACIONAL (21)"

    '20 - VACACIONES (26/02/2022 X AHORA SOLO SE CALCULARA CON DIAS)
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Vacation pay for concept "20". Days captured in Cap1 are priced at the daily wage and
        ' copied to "DVAC"; otherwise Cap2 is taken as a fixed amount. With nothing captured, the
        ' days come from the "DVAC" total. The whole amount is taxable.
        Dim DIASVACACIONES As Double

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If (.Item("20").Capturado) Then
                        If (.Item("20").Cap1) <> 0 Then
                            ' Example: Cap1 = 6 days and SueldoDiario = 500 give Total = 3000.
                            .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                            ' Copies the captured days into "DVAC" so that other concepts reading
                            ' vacation days see the same count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' Cap1 is zero here, so Cap2 is taken as an amount that is already
                            ' priced.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                        'si se capturan dias los calcula a total
                    Else
                        'total de dias
                        If (.Item("DVAC").Total > 0) Then
                            ' When not captured and "DVAC" is zero or negative, neither branch
                            ' runs, and Total keeps whatever value it already had.
                            DIASVACACIONES = (.Item("DVAC").Total)
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * DIASVACACIONES)
                            ' Records the days in Cap1. The premium functions later read "20".Cap1
                            ' as the vacation days for this concept.
                            .Item("20").Cap1 = (.Item("DVAC").Total)
                        End If
                    End If

                    '*************************************************************************************************************
                    .Item("PGR1").Total += .Item("20").Total
                    '*************************************************************************************************************

                    .Item("20").Exento = 0
                    ' The exempt part is forced to zero, so the whole vacation amount is taxable.
                    .Item("20").Gravado = (.Item("20").Total - .Item("20").Exento)
                End With
            End With

        Catch ex As Exception
            ' The error is only displayed. The function returns no value in either case, and
            ' callers see only the concept values written before the failure.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


    '20 - VACACIONES PROPORCIONALES
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Proportional vacations ("20A"). It looks up the worker's vacation days for their
        ' seniority, turns them into a daily fraction of days/365, and pays that fraction for the
        ' days worked in the period. It also sets up "21" as captured with that same fraction.
        Dim Antiguedad As Integer

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dias_mes As Integer
                        ' Number of days in the month of the period start date (28 to 31). It is
                        ' used only to test for 31-day months.
                        dias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim DiasRegularesVacaciones As Integer = 0
                        ' One extra day is added only when all five conditions hold: a 31-day
                        ' month, a category starting with "Q", the period closes the month, a
                        ' worker type starting with "C", and the PagoConfianza flag is set.
                        If (dias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            DiasRegularesVacaciones = 1
                        End If

                        ' Completed years of service; the +1 makes the first year of service 1. A
                        ' hire late in one year and a period ending early in the next give 1.
                        Antiguedad = (AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                        Dim r_primavac() As DataRow
                        ' Filters the integration table by worker type and seniority, written into
                        ' the filter text as quoted strings. Only the first matching row is used.
                        ' With no match, both days and percentage stay zero and "20A" ends up as
                        ' zero.
                        r_primavac = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                        Dim i_dvaca As Integer = 0
                        Dim i_primavac As Double = 0
                        Dim i_fraccvaca As Double = 0


                        If r_primavac.Length > 0 Then
                            i_dvaca = r_primavac(0)("dias_vacaciones")
                            ' The premium percentage is read here but not used anywhere else in
                            ' this function.
                            i_primavac = r_primavac(0)("porcentaje_prima")

                            ' Both operands are integers, but VB's "/" does floating-point
                            ' division, so the fraction is not truncated. For example, 12 days
                            ' gives 12/365 ≈ 0.032877 vacation days per day worked.
                            i_fraccvaca = (i_dvaca / 365)
                        End If

                        .Item("21").Cap1 = i_fraccvaca
                        ' Marking "21" as captured with the fraction in Cap1 sends a later call to
                        ' p_21_PRIMA_VACACIONAL_ down its captured branch. That branch prices the
                        ' premium on this fraction, so this function must run before it.
                        .Item("21").Capturado = True

                        .Item("20A").Cap1 = i_fraccvaca
                        ' Worked example: fraction 0.032877, DNOM 15, DPEND 0 and one extra day
                        ' give 16 × 0.032877 ≈ 0.526 days. At a daily wage of 500 that is ≈
                        ' 263.01. Unlike "20", this amount is not added to "PGR1".
                        .Item("20A").Total = (i_fraccvaca * (.Item("DNOM").Total + .Item("DPEND").Total + DiasRegularesVacaciones) * mTRABAJADOR.SueldoDiario)

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try


    End Function


    '21 - PRIMA VACACIONAL
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Vacation premium ("21") entry point. A captured premium is priced and capped directly
        ' here. Otherwise it dispatches on the company key and on gPARAMS02.TipoPrimaVacacional:
        ' "P" for proportional, "A" for anniversary, "C" for captured. Any other type computes
        ' nothing.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' The exemption cap is 15 daily units: the UMA daily value when the
                            ' concept's Exento_UMA flag is set, otherwise the daily minimum wage.
                            ' For example, a daily value of 100 gives a cap of 1500.
                            Dim EXCENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If (.Item("21").Capturado) Then
                                If (.Item("21").Cap1) <> 0 Then
                                    ' Days in Cap1 × daily wage × the worker's premium percentage.
                                    ' For example, 12 × 500 × 25/100 = 1500.
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                                Else
                                    If (.Item("21").Cap2) <> 0 Then
                                        .Item("21").Total = .Item("21").Cap2
                                    Else
                                        .Item("21").Total = 0
                                    End If
                                End If
                                ' EX21 is reset before the split, so a zero premium leaves EX21 at
                                ' zero and does not touch Exento or Gravado.
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then
                                    ' Below the cap, the premium is fully exempt. For example,
                                    ' Total 1000 with cap 1500 gives Exento 1000 and Gravado 0. At
                                    ' or above the cap, the else branch exempts 1500, so Total
                                    ' 2000 gives Gravado 500.
                                    If EXCENTO > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - EXCENTO)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                    Else
                                        .Item("EX21").Total = EXCENTO
                                        .Item("21").Exento = EXCENTO
                                        .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                    End If
                                End If
                            Else
                                ' Company "003" goes to the anniversary calculation only for
                                ' category factor "C". For "003" workers in other categories, no
                                ' premium is calculated on this path.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES) 'CALCULO DE ACUERDO A LA FECHA DE ANIVERSARIO

                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then


                                    ' The premium type is a global setting, so every worker not in
                                    ' company "003" uses the same method.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        'PRIMA VACACIONAL PROPORCIONAL
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        'PRIMA VACACIONAL ANIVERSARIO
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        'PRIMA VACACIONAL capturada
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Failures inside the called sub-functions are caught by their own handlers. This
            ' message appears only for errors raised directly in this function.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: a percentage of the vacation pay already computed in "20" and "20A".
    ''' The exempt part is limited by what remains of the yearly cap when annual accumulations are
    ''' available, and by the per-call cap otherwise. Finally the exempt amount is added to "EXEN".
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ExentoPrimaVac As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim mCONCEPTO As CLS_CONCEPTO
                            Dim EXCENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If (.Item("21").Capturado) Then
                                If (.Item("21").Cap1) <> 0 Then
                                    ' The captured options are checked in order: days in Cap1, a
                                    ' fixed amount in Cap2, then a percentage in Cap3 applied to
                                    ' the vacation totals. If all three are zero, the premium is
                                    ' zero.
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf (.Item("21").Cap2) <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf (.Item("21").Cap3) <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' Example: "20" total 3000, "20A" total 263.01 and f_pvaca 25 give
                                ' (3263.01) × 0.25 ≈ 815.75. The days of both concepts are summed
                                ' into Cap1.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            ' The annual collection holds the year-to-date exempt premium
                            ' ("EX21".AcumuladoAnual). That value lets the cap apply per year
                            ' rather than per payment.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                ' At the first period of the year no exemption has been used yet,
                                ' so the full cap is available.
                                If mPERIODO.IsAnioInicio Then
                                    ExentoPrimaVac = EXCENTO
                                Else
                                    ' The values are compared as text, so they must format
                                    ' identically. When they match, the yearly cap is used up and
                                    ' nothing more is exempt.
                                    If EXCENTO.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                                        ExentoPrimaVac = 0
                                    Else
                                        ' Example: cap 1500 and 900 already exempted this year
                                        ' leave 600. A premium of 1000 then splits into Exento 600
                                        ' and Gravado 400.
                                        ExentoPrimaVac = EXCENTO - mCONCEPTO.AcumuladoAnual
                                    End If
                                End If

                                ' If earlier payments exceeded the cap, the remainder would be
                                ' negative. It is clamped to zero so that the premium becomes
                                ' fully taxable.
                                If ExentoPrimaVac < 0 Then ExentoPrimaVac = 0


                                If ExentoPrimaVac > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                Else
                                    If ExentoPrimaVac > 0 Then
                                        .Item("EX21").Total = ExentoPrimaVac
                                        .Item("21").Exento = ExentoPrimaVac
                                        .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                    End If
                                End If
                            Else

                                ' Without annual data, only a positive total below the cap is
                                ' fully exempt. In every other case EX21 and Exento are set to the
                                ' full cap.
                                If EXCENTO > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - EXCENTO)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                Else
                                    .Item("EX21").Total = EXCENTO
                                    .Item("21").Exento = EXCENTO
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                End If
                            End If

                            ' Adds this premium's exempt amount to the shared "EXEN" accumulator,
                            ' once per call.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With 'mCONCEPTOSANUALES
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary premium: the full yearly premium is paid only in the period whose window
    ''' contains the worker's hire anniversary for the fiscal year. Workers of company "003" with
    ''' category "S" are sent to the proportional calculation instead. The exempt split then follows
    ''' the same yearly-cap rules as the proportional method.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MesesTrabajados As Double = 0
            Dim DiasPrimaVac As Integer = 0
            Dim PPrimaVac As Integer = 0

            'a los mecanicos se les da proporcional
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' CategoriaFactor is compared here without Trim, unlike the dispatch
                            ' in p_21_PRIMA_VACACIONAL_. The redirect happens only when the field
                            ' is exactly "S".
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else

                                Dim mCONCEPTO As CLS_CONCEPTO
                                Dim ExentoPrimaVac As Double
                                Dim FechaIngreso As Date
                                Dim EXCENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                ' A hire date left at the Date default (midnight of year 1) falls
                                ' back to FechaAlta.
                                FechaIngreso = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                                ' In a non-leap fiscal year, a 29 February hire date is moved to
                                ' the 28th, so that the anniversary string below forms a valid
                                ' date.
                                If mPERIODO.IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                                    FechaIngreso = FechaIngreso.AddDays(-1)
                                End If

                                ' Builds the anniversary as a day/month/year string for the fiscal
                                ' year. CDate parses it later with the current culture, so the
                                ' day-first order must match that culture.
                                Dim mAnioAniv As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                                Dim FechaIniPeriodoCalPV As Date
                                Dim FechaFinPeriodoCalPV As Date
                                Dim EsPeriodoAcumuladoPV As Boolean = False

                                ' "PA" uses the period's own dates as the window and always counts
                                ' as an accrual period.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                    'la prima vacacional se calculara proporcional cuando la FORMULA sea en aniversario...
                                    'pagos adelantados
                                    FechaIniPeriodoCalPV = mPERIODO.FechaInicial
                                    FechaFinPeriodoCalPV = mPERIODO.FechaFinal
                                    EsPeriodoAcumuladoPV = True
                                End If

                                ' "IM" and "FM" use the whole accumulation month as the window.
                                ' The period qualifies only if it is the first period of the month
                                ' ("IM") or the last one ("FM"). Any other frequency value leaves
                                ' EsPeriodoAcumuladoPV False, so no premium is paid.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    'la prima vacacional se calculara proporcional cuando la FORMULA sea en aniversario...
                                    'pagos mensuales (inicio de mes o fin de mes) depende del sistema
                                    FechaIniPeriodoCalPV = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                    ' Dias_Mes supplies the last day of the accumulation month, so
                                    ' the window covers the full month.
                                    FechaFinPeriodoCalPV = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then 'inicio de mes
                                        EsPeriodoAcumuladoPV = True
                                    End If
                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then 'fin de mes
                                        EsPeriodoAcumuladoPV = True
                                    End If


                                End If


                                'calculo proporcional
                                DiasPrimaVac = mTRABAJADOR.f_vaca
                                ' The premium days and percentage come from the worker's own
                                ' factors, not from the integration table.
                                PPrimaVac = mTRABAJADOR.f_pvaca

                                'sera cada aniversario, calcula si el aniversario esta dentro del mes que se esta acumulando
                                'ejem. 03 de marzo 2017, entonces en marzo 2017 sera el aniversario
                                If EsPeriodoAcumuladoPV And FechaIngreso < FechaIniPeriodoCalPV And FechaIniPeriodoCalPV <= CDate(mAnioAniv) And FechaFinPeriodoCalPV >= CDate(mAnioAniv) Then

                                    'obtiene los meses trabajados de una forma exacta...
                                    MesesTrabajados = (DateDiff("d", FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                    MesesTrabajados = Convert.ToDouble(Decimal.Truncate(MesesTrabajados)) + 1 'se agrega 1

                                    ' Example: 12 premium days × daily wage 500 × 25/100 = 1500
                                    ' for the full year.
                                    .Item("21").Total = DiasPrimaVac * mTRABAJADOR.SueldoDiario * (PPrimaVac / 100)
                                    .Item("21").Cap1 = DiasPrimaVac

                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                                        ' For company "009", the yearly premium is turned into a
                                        ' per-day amount of Total/365 and stored in Cap3. It is
                                        ' then rescaled by the day count computed next.
                                        .Item("21").Cap3 = (.Item("21").Total / 365)
                                        Dim SumaDias2014 As Integer

                                        'corrige 2014 / contar solo los dias desde 16/01/2014 hasta el aniversario
                                        SumaDias2014 = CInt(DateDiff("d", CDate("16/01/2014"), CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year))) And CInt(mPERIODO.FechaFinal >= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & DateTime.Now.Year))

                                        .Item("21").Total = .Item("21").Cap3 * SumaDias2014
                                    End If


                                    ' The exempt split mirrors the proportional method: the yearly
                                    ' remainder when annual data exists, and the per-call cap
                                    ' otherwise.
                                    If Not mCONCEPTOSANUALES Is Nothing Then
                                        mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                        If mPERIODO.IsAnioInicio Then
                                            ExentoPrimaVac = EXCENTO
                                        Else
                                            'para el caso de prima vacacional, deben ser
                                            'comparadas a importes de naturaleza semejante 

                                            If (EXCENTO.ToString).Trim = (mCONCEPTO.AcumuladoAnual.ToString).Trim Then
                                                ' A text match between the cap and the year-to-date
                                                ' exempt amount means no exemption is left.
                                                ExentoPrimaVac = 0
                                            Else
                                                ExentoPrimaVac = EXCENTO - mCONCEPTO.AcumuladoAnual
                                            End If
                                        End If

                                        If ExentoPrimaVac < 0 Then ExentoPrimaVac = 0

                                        'Exento = Total
                                        If ExentoPrimaVac > .Item("21").Total Then
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)

                                            'Exento = Excento
                                        ElseIf ExentoPrimaVac > 0 Then
                                            .Item("EX21").Total = ExentoPrimaVac
                                            .Item("21").Exento = ExentoPrimaVac
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)

                                        ElseIf ExentoPrimaVac = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                        End If
                                    Else
                                        If EXCENTO > .Item("21").Total And .Item("21").Total > 0 Then
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("PGR1").Total += (.Item("21").Total - EXCENTO)
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                        ' Without annual data, an amount above the cap exempts
                                        ' exactly the cap. Otherwise the whole amount, including
                                        ' zero, is recorded as exempt.
                                        ElseIf .Item("21").Total > EXCENTO Then
                                            .Item("EX21").Total = EXCENTO
                                            .Item("21").Exento = EXCENTO
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                        Else
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                        End If
                                    End If
                                End If 'fin del aniversario que cae en el rango validar fecha inicio y fin

                                ' This line runs for every worker not redirected to the
                                ' proportional calculation, even when the anniversary falls
                                ' outside the window. In that case it adds whatever EX21 already
                                ' holds.
                                .Item("EXEN").Total += .Item("EX21").Total

                            End If
                        End With
                    End With 'mCONCEPTOSANUALES
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: the amount comes only from the captured fields. Then the same yearly or
    ''' per-call exemption split is applied, and the exempt part is added to "EXEN".
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim mCONCEPTO As CLS_CONCEPTO
                            Dim EXCENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If (.Item("21").Capturado) Then
                                If (.Item("21").Cap1) <> 0 Then
                                    ' The worker's premium percentage is written to Cap2 so the
                                    ' captured record shows the rate used. For example, Cap1 10
                                    ' days × 500 × 25/100 = 1250.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                                Else
                                    ' With no days captured, Cap3 is taken as the amount. If the
                                    ' concept is not captured at all, Total keeps its previous
                                    ' value.
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            Dim ExentoPrimaVac As Double
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")


                                If mPERIODO.IsAnioInicio Then
                                    ExentoPrimaVac = EXCENTO
                                Else
                                    ' Unlike the other premium methods there is no text
                                    ' comparison. Any overrun produces a negative value, which the
                                    ' next line clamps to zero.
                                    ExentoPrimaVac = EXCENTO - mCONCEPTO.AcumuladoAnual
                                End If


                                If ExentoPrimaVac < 0 Then ExentoPrimaVac = 0

                                'Exento = Total
                                If ExentoPrimaVac > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)

                                    'Exento = Excento
                                ElseIf ExentoPrimaVac > 0 Then
                                    .Item("EX21").Total = ExentoPrimaVac
                                    .Item("21").Exento = ExentoPrimaVac
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                End If
                            Else
                                ' Without annual data, a positive total under the cap is fully
                                ' exempt. Otherwise exactly the cap is recorded as exempt.
                                If EXCENTO > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - EXCENTO)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                Else
                                    .Item("EX21").Total = EXCENTO
                                    .Item("21").Exento = EXCENTO
                                    .Item("21").Gravado = (.Item("21").Total - .Item("21").Exento)
                                End If
                            End If

                            ' Adds the exempt part to "EXEN", once per call.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    'Prima vacacional ejercicios anteriores
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Premium from earlier fiscal years ("21A"): a captured amount in Cap1 becomes the total.
        ' It is fully taxable and is added to "PGR1". When not captured, the existing total is
        ' used as it stands.
        Try
            With mCONCEPTOS

                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                '*********************************************************************************************************
                .Item("PGR1").Total += .Item("21A").Total
                '*********************************************************************************************************

                .Item("21A").Exento = 0
                .Item("21A").Gravado = (.Item("21A").Total - .Item("21A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "OTROS CONCEPTOS "

    '22 - PREMIO x PRODUCTIVIDAD (15/01/2016)
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Productivity bonus ("22"): the first non-zero value among Cap1, Cap2 and Cap3 becomes
        ' the total. If all three are zero, Total is left unchanged. The whole amount is taxable
        ' and is added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                '*********************************************************************************************************
                .Item("PGR1").Total += .Item("22").Total
                '*********************************************************************************************************

                .Item("22").Exento = 0
                .Item("22").Gravado = (.Item("22").Total - .Item("22").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    '23 - GRATIFICACION 10 DE MAYO (30/11/2013) -
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Bonus "23": a captured Cap1 amount becomes the total. It is fully taxable and is added
        ' to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                '*********************************************************************************************************
                .Item("PGR1").Total += .Item("23").Total
                '*********************************************************************************************************

                .Item("23").Exento = 0
                .Item("23").Gravado = (.Item("23").Total - .Item("23").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    '24 - DESCUENTO POR PAGO EN EXCESO (07/02/2014)
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction "24": the captured amount is stored as a negative total, so it reduces sums
        ' that include it. Unlike the other concepts here, it is not added to "PGR1".
        Try
            With mCONCEPTOS

                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * (-1)
                End If

                .Item("24").Exento = 0
                ' Gravado equals the negative total, so the taxable part of this concept is
                ' negative too.
                .Item("24").Gravado = (.Item("24").Total - .Item("24").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function


    '25 - INCENTIVO DE ANIVERSARIO (29/12/2016)
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Bonus "25": the first non-zero value among Cap1, Cap2 and Cap3 becomes the total,
        ' following the same precedence as "22". It is fully taxable and is added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If


                '*********************************************************************************************************
                .Item("PGR1").Total += .Item("25").Total
                '*********************************************************************************************************

                .Item("25").Exento = 0
                .Item("25").Gravado = (.Item("25").Total - .Item("25").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    '27 - AYUDA EN RENTA (08/06/2018)
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "27": a captured periodic amount is prorated to the days actually paid in the
        ' period. The divisor depends on the company key and the category factor.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim dias_mes As Integer
                        Dim Dias As Double
                        dias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) '31, 30, 28 o 29

                        'DIAS PARA HACER EL CALCULO DIFERENCIA POR SUELDO PREDETERMINADO 
                        Dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        Dias = Dias - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                        If .Item("27").Capturado Then
                            ' Company "008" treats Cap1 as a 30-day amount, category "C" treats it
                            ' as a 15-day amount, and everyone else uses the real length of the
                            ' period's month.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = ((.Item("27").Cap1 / 30) * Dias)
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("27").Total = ((.Item("27").Cap1 / 15) * Dias)
                                Else
                                    ' Example: Cap1 3000, 15 paid days in a 31-day month give
                                    ' 3000/31 × 15 ≈ 1451.61.
                                    .Item("27").Total = ((.Item("27").Cap1 / dias_mes) * Dias)
                                End If

                            End If
                        End If

                        ' When not captured, the existing total is still added to "PGR1".
                        .Item("PGR1").Total += .Item("27").Total

                        .Item("27").Exento = 0
                        ' The exempt part is zero, so the whole amount is taxable.
                        .Item("27").Gravado = (.Item("27").Total - .Item("27").Exento)

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
