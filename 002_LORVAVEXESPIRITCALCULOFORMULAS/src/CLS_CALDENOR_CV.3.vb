' Computes one worker's perception concepts for a payroll period: vacation pay, the vacation
' premium and several captured or prorated bonuses. Every function returns Nothing and works only
' by setting Total, Cap, Exento and Gravado on items of the shared concept collection, keyed by
' concept code. Several also add into the PGR1, EXEN and EX21 running items, which this code only
' ever increases, so those must start at zero for the period. The order of calls matters: concept
' 21 reads the totals of 20 and 20A, and 20A can pre-mark 21 as captured. p_21_PRIMA_VACACIONAL_
' routes to a proportional, anniversary or captured variant, and all of them cap the exempt part
' at fifteen daily UMA or minimum-wage values. Errors are shown in a message box and swallowed, so
' any fields already written stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
#Region "20.- VACACIONES ()"

    ''' <summary>
    ''' Vacation pay for concept 20. A captured Cap1 is a number of days, paid as days ×
    ''' SueldoDiario and echoed into DVAC.Cap1. A captured Cap2 is a ready amount. Without capture,
    ''' the DVAC total supplies the days. Example: Cap1 6 with SueldoDiario 500 gives 3000. When 20
    ''' is not captured and DVAC is zero, Total keeps whatever it held on entry.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_20_VACACIONES_ = Nothing

            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("20").Capturado = True Then ' = DVAC * salario_diario
                        ' `<> Nothing` on a numeric field compares against zero, so a Cap1 of 0
                        ' counts as no day count and the amount in Cap2 is used instead.
                        If .Item("20").Cap1 <> Nothing Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' Capturó Importe
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' `> Nothing` tests for a positive day count in DVAC.
                        If .Item("DVAC").Total > Nothing Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If


                    ' The amount joins the PGR1 running sum before its exempt/taxed split, so an
                    ' exception after this line leaves the sum already increased.
                    .Item("PGR1").Total += .Item("20").Total

                    ' Assigning Nothing to the numeric field sets it to zero, so the whole of the
                    ' vacation pay is taxed.
                    .Item("20").Exento = Nothing

                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try


    End Function
#End Region

#Region "20A.- VACACIONES PROPORC.NOM ()"

    ''' <summary>
    ''' Proportional vacation pay for concept 20A, using the vacation days of the worker's antiquity
    ''' row. It also primes concept 21 with the vacation days accrued in the period.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_20A_VacacionesProporcionNom = Nothing

            With mCONCEPTOS

                Dim dsFac As DataRow()
                Dim DiasVac As Integer
                Dim PorcPrima As Double, inte As Double
                Dim _diasMes_profe As Integer
                Dim bGQ As Integer
                Dim cDFILQ As Integer

                ' Days in the calendar month where the period starts; only the 31-day case matters
                ' here.
                _diasMes_profe = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                bGQ = 0

                '  Prima vacacional anual compensada en salario 
                If _diasMes_profe = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    bGQ = 1
                End If

                ' Completed years plus one, so the first year is row 1: hired in December with a
                ' period ending the next January gives 0 + 1 = 1.
                cDFILQ = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                dsFac = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & cDFILQ & "'")
                DiasVac = 0
                PorcPrima = 0
                inte = 0

                ' With no matching antiquity row, DiasVac and inte stay 0, so both 20A and 21.Cap1
                ' come out as 0.
                If dsFac.Length > 0 Then
                    DiasVac = dsFac(0).Item("dias_vacaciones")
                    PorcPrima = dsFac(0).Item("porcentaje_prima")

                    ' Daily accrual factor: a row with 12 vacation days gives 12 / 365 ≈ 0.0329
                    ' vacation days per paid day.
                    inte = DiasVac / 365
                End If

                ' Marking 21 as captured with the vacation days accrued in the period makes a later
                ' call to p_21_PRIMA_VACACIONAL_ take its captured branch (Cap1 × SueldoDiario ×
                ' f_pvaca / 100) instead of routing by company or TipoPrimaVacacional. This only
                ' takes effect if this runs before concept 21. When inte is 0, that branch falls
                ' through to Cap2.
                .Item("21").Cap1 = inte * (.Item("DNOM").Total + .Item("DPEND").Total + bGQ)
                .Item("21").Capturado = True
                .Item("20A").Cap1 = inte
                ' Accrued days times the daily salary: inte 0.0329, DNOM 15, DPEND 0, bGQ 0 and
                ' SueldoDiario 500 give about 0.49 days and 246.58.
                .Item("20A").Total = inte * (.Item("DNOM").Total + .Item("DPEND").Total + bGQ) * mTRABAJADOR.SueldoDiario
                ' Concept 20A is fully taxed and, unlike concept 20, is not added to PGR1.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try


    End Function

#End Region
#Region "21.- PRIMA VACACIONAL  ()"

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            p_21_PRIMA_VACACIONAL_ = Nothing

            With mCONCEPTOS

                ' IIf evaluates both arguments before choosing. The cap is fifteen times the UMA
                ' daily value when Exento_UMA is set, otherwise fifteen minimum daily wages; a
                ' daily value of 100 gives 1500.
                Dim ImporteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Implmentado para el cliente
                If mCONCEPTOS("21").Capturado = True Then
                    If .Item("21").Cap1 <> Nothing Then
                        ' Captured days are paid at f_pvaca percent of the daily salary: Cap1 6,
                        ' SueldoDiario 500 and f_pvaca 25 give 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> Nothing Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                    ' EX21 is reset for the period. If Total is zero, EX21 stays zero and 21's
                    ' Exento and Gravado are left as they were.
                    .Item("EX21").Total = 0

                    If .Item("21").Total <> 0 Then
                        ' The exempt part is the smaller of the amount and the cap. With a cap of
                        ' 1500, a Total of 750 is wholly exempt, while 2000 splits into 1500
                        ' exempt and 500 taxed. This captured branch reads no annual accumulation
                        ' and adds nothing to EXEN.
                        If ImporteExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - ImporteExento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = ImporteExento
                            .Item("21").Exento = ImporteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                Else

                    ' Implmentado para el cliente
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' For company 003 only a trimmed category of C reaches the anniversary
                        ' rule; any other 003 category gets no calculation here.
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    ' Every other company follows TipoPrimaVacacional: P is proportional, A is
                    ' anniversary and C is captured. Any other value leaves concept 21 untouched.
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                    End If

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional premium. Captured values are tried in order: Cap1 as days at f_pvaca percent,
    ''' Cap2 as a fixed amount and Cap3 as a percentage of the 20 plus 20A vacation pay. Uncaptured,
    ''' the premium is f_pvaca percent of that same vacation pay, so 20 and 20A must already be
    ''' computed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            p_21_PRIMA_VACACIONAL_PROPORCIONAL_ = Nothing

            With mCONCEPTOS

                Dim PrimaExenta As Double, Importe As Double
                Dim ImporteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> Nothing Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> Nothing Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> Nothing Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Example: a 20 Total of 3000, a 20A Total of 0 and f_pvaca 25 give 750. Cap1
                    ' records the summed vacation days behind it.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With the annual collection present, the cap is shared across the year: only what
                ' is left of it after this year's accumulated EX21 amounts can be exempt here.
                If mCONCEPTOSANUALES IsNot Nothing Then

                    With mCONCEPTOSANUALES.Item("EX21")

                        ' In the first period of the fiscal year the whole cap is available, and
                        ' the accumulation is not read.
                        If mPERIODO.IsAnioInicio Then
                            PrimaExenta = ImporteExento
                        Else
                            ' When the string forms of the cap and the accumulation match, nothing
                            ' is left. Otherwise the remainder is their difference, clamped at
                            ' zero below.
                            If ImporteExento.ToString = .AcumuladoAnual.ToString Then
                                PrimaExenta = 0
                            Else
                                PrimaExenta = ImporteExento - .AcumuladoAnual
                            End If
                        End If

                        If PrimaExenta < 0 Then PrimaExenta = 0

                        ' Example: a cap of 1500 with 1000 already accumulated leaves 500. A Total
                        ' of 750 then splits into 500 exempt and 250 taxed, while a Total of 300
                        ' is exempt in full.
                        If PrimaExenta > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            If PrimaExenta > 0 Then
                                mCONCEPTOS.Item("EX21").Total = PrimaExenta
                                mCONCEPTOS.Item("21").Exento = PrimaExenta
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If

                    End With

                Else

                    ' Without annual data each period gets the whole cap on its own. With a
                    ' positive cap, Math.Min keeps Exento from exceeding Total, and a non-positive
                    ' Total ends with Exento equal to that Total.
                    Importe = ImporteExento

                    If Importe > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - Importe)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Math.Min(Importe, .Item("21").Total)
                        .Item("21").Exento = .Item("EX21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' This period's EX21 joins the EXEN running sum of exempt amounts.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Prima Vacacional Aniversario
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim FechaAniversario As DateTime
        Dim AniosContinuos As Double
        Dim DiasVaca As Integer = 0
        Dim DiasPrima As Integer = 0
        Dim PrimaExenta As Double, Importe As Double
        Dim cpropV As Integer
        Dim cAnual As String
        Dim PeriodoDental As DateTime
        Dim PeriodoDental_final As DateTime
        Dim FechaDeApoyo As Boolean

        Try

            p_21_PRIMA_VACACIONAL_ANIVERSARIO_ = Nothing

            FechaDeApoyo = False

            With mCONCEPTOS

                ' Company 003 with CategoriaFactor exactly "S" (not trimmed here) is handed to the
                ' proportional rule. The EXEN addition below sits in the other branch, so EXEN is
                ' added only once, by that rule.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    ' La obtenemos promporcionalmente
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Importe = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' An unset FechaIngreso falls back to FechaAlta as the date the anniversary is
                    ' counted from.
                    FechaAniversario = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                    ' Si el año no es bisiesto no considerar el 29 de febrero
                    If mPERIODO.IsBisiesto = False And FechaAniversario.Day.ToString = "29" And FechaAniversario.Month.ToString = "2" Then
                        ' In a non-leap period, a 29 February anniversary moves to 28 February so
                        ' the day/month text below names a real date.
                        FechaAniversario = FechaAniversario.AddDays(-1)
                    End If
                    ' This year's anniversary as day/month/year text. CDate parses it under the
                    ' current culture, so the day-first order must match that culture.
                    cAnual = FechaAniversario.Day.ToString & "/" & FechaAniversario.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                    ' Para realizar calculos quincenales, mensuales ( ini o final ) PP-PH //21Z
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        PeriodoDental = mPERIODO.FechaInicial
                        PeriodoDental_final = mPERIODO.FechaFinal
                        FechaDeApoyo = True
                    End If

                    ' "IM" and "FM" make the window the whole accumulation month, from day 1 to
                    ' Dias_Mes. The check is allowed only in the month's first period (IM) or its
                    ' last period (FM), so the premium is paid at most once that month. Any other
                    ' frequency leaves FechaDeApoyo false, and nothing is calculated.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        PeriodoDental = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        PeriodoDental_final = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            FechaDeApoyo = True
                        End If

                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            FechaDeApoyo = True
                        End If

                    End If


                    DiasVaca = mTRABAJADOR.f_vaca
                    DiasPrima = mTRABAJADOR.f_pvaca

                    ' The premium is paid only when three things hold: the check is allowed, the
                    ' start date lies before the window, and this year's anniversary falls inside
                    ' the window. Example: a worker hired on 10/3 of an earlier year, under PA, is
                    ' paid in the period 1 to 15 March but not in 16 to 31 March.
                    If FechaDeApoyo = True And FechaAniversario < PeriodoDental And PeriodoDental <= CDate(cAnual) And PeriodoDental_final >= CDate(cAnual) Then

                        AniosContinuos = DateDiff(DateInterval.Day, FechaAniversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                        AniosContinuos = Decimal.Truncate(CDec(AniosContinuos))
                        AniosContinuos += 1

                        ' Importe prima 
                        .Item("21").Total = DiasVaca * mTRABAJADOR.SueldoDiario * (DiasPrima / 100)
                        ' Cap1 keeps the day count behind the Total just set from f_vaca days ×
                        ' SueldoDiario × f_pvaca percent: 12 × 500 × 25 / 100 = 1500.
                        .Item("21").Cap1 = DiasVaca

                        ' For company 009, Cap3 holds the premium per day of a year, and Total is
                        ' rescaled from it by cpropV.
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            .Item("21").Cap3 = .Item("21").Total / 365
                            cpropV = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaAniversario.Day.ToString & "/" & FechaAniversario.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= (FechaAniversario.Day.ToString & "/" & FechaAniversario.Month.ToString & "/" & Date.Now.Year))
                            .Item("21").Total = .Item("21").Cap3 * (cpropV)
                        End If

                        ' Same remaining-annual-cap split as the proportional rule. PrimaExenta is
                        ' clamped at zero, so when the final ElseIf is reached it always matches.
                        If mCONCEPTOSANUALES IsNot Nothing Then

                            With mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    PrimaExenta = Importe
                                Else
                                    If Importe.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                        PrimaExenta = 0
                                    Else
                                        PrimaExenta = Importe - .AcumuladoAnual
                                    End If
                                End If

                                If PrimaExenta < 0 Then PrimaExenta = 0

                                If PrimaExenta > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    If PrimaExenta > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = PrimaExenta
                                        mCONCEPTOS.Item("21").Exento = PrimaExenta
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf PrimaExenta = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If

                            End With

                        Else


                            ' Without annual data, the same per-period split as the proportional
                            ' rule.
                            If Importe > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - Importe)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = Math.Min(Importe, .Item("21").Total)
                                .Item("21").Exento = .Item("EX21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                    End If

                    ' Runs even when the anniversary check fails, adding whatever EX21 already
                    ' holds.
                    .Item("EXEN").Total += .Item("EX21").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-mode premium. A captured Cap1 is a day count paid at f_pvaca percent, with that
    ''' percentage copied into Cap2. Otherwise a captured Cap3 is taken as the amount. When 21 is
    ''' not marked captured, Total is used as it stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            p_21_PRIMA_VACACIONAL_CAPTURADA_ = Nothing

            With mCONCEPTOS

                Dim PrimaExenta As Double, Importe As Double

                Importe = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    ' Example: Cap1 6, f_pvaca 25 and SueldoDiario 500 give a Cap2 of 25 and a
                    ' Total of 750.
                    If .Item("21").Cap1 <> Nothing Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If mCONCEPTOSANUALES IsNot Nothing Then

                    With mCONCEPTOSANUALES.Item("EX21")

                        ' Here the remainder is a plain subtraction, without the string comparison
                        ' the other two rules make. The clamp below still keeps it at zero or
                        ' above.
                        If mPERIODO.IsAnioInicio Then
                            PrimaExenta = Importe
                        Else
                            PrimaExenta = Importe - .AcumuladoAnual
                        End If

                        If PrimaExenta < 0 Then PrimaExenta = 0

                        If PrimaExenta > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            If PrimaExenta > 0 Then
                                mCONCEPTOS.Item("EX21").Total = PrimaExenta
                                mCONCEPTOS.Item("21").Exento = PrimaExenta
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If

                    End With

                Else

                    ' Same per-period split as the other rules when no annual collection is
                    ' passed.
                    If Importe > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - Importe)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Math.Min(Importe, .Item("21").Total)
                        .Item("21").Exento = .Item("EX21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' This period's EX21 joins the EXEN running sum.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

#End Region
#Region "21A - PRIMA VACACIONAL (EJERCICIO ANTERIOR)"
    ''' <summary>
    ''' Concept 21A: a captured Cap1 is the amount, otherwise Total stays as given. All of it is
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_21A_P_VACACION_EJER_ANT_ = Nothing

            With mCONCEPTOS

                If .Item("21A").Capturado = True Then ' cap 1
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "22.- PREMIO POR PRODUCTIVIDAD  ()"
    ''' <summary>
    ''' Concept 22: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, checked without looking
    ''' at Capturado. If all three are zero, Total keeps its incoming value. The result is taxed in
    ''' full and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_22_PREMIOxPRODUCTIVIDAD_ = Nothing

            With mCONCEPTOS

                If .Item("22").Cap1 <> Nothing Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> Nothing Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> Nothing Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try


    End Function
#End Region
#Region "23.- GRATIFICACION 10 DE MAYO ()"
    ''' <summary>
    ''' Concept 23: a captured Cap1 is the amount. It is taxed in full and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_23_GRATIFICACION_10_MAYO_ = Nothing

            With mCONCEPTOS

                If .Item("23").Capturado = True Then ' cap1
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region "24.- DESCUENTO POR PAGO EN EXCESO ()"
    ''' <summary>
    ''' Concept 24 takes a captured Cap1 amount and marks it fully taxed. Unlike the neighbouring
    ''' concepts, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_24_DESCUENTO_PAGO_EN_EXCESO_ = Nothing

            With mCONCEPTOS

                If .Item("24").Capturado = True Then ' cap1
                    .Item("24").Total = .Item("24").Cap1
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region "25.- INCENTIVO ()"
    ''' <summary>
    ''' Concept 25 uses the same Cap1, Cap2, Cap3 fallback as concept 22, fully taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_25_INCENTIVO_ = Nothing

            With mCONCEPTOS

                If .Item("25").Cap1 <> Nothing Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> Nothing Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> Nothing Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region "27.- AYUDA RENTA ()"
    ''' <summary>
    ''' Concept 27 prorates a captured monthly amount in Cap1 by the days worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            p_27_AYUDA_RENTA_ = Nothing

            With mCONCEPTOS

                Dim _diasMes_profe As Integer
                Dim DIAS_LABORADOS As Double

                _diasMes_profe = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Days worked are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS; for
                ' example 15 + 0 + 0 + 0 − 1 = 14.
                DIAS_LABORADOS = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                DIAS_LABORADOS -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                If .Item("27").Capturado = True Then ' cap1

                    ' The divisor depends on the worker. Company 008 uses a 30-day month, category
                    ' C elsewhere uses 15, and the rest use the real length of the month where the
                    ' period starts. Example: Cap1 3000 in a 31-day month with 14 days worked
                    ' gives 3000 / 31 × 14 ≈ 1354.84.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * (DIAS_LABORADOS)
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = .Item("27").Cap1 / 15 * (DIAS_LABORADOS)
                        Else
                            .Item("27").Total = .Item("27").Cap1 / _diasMes_profe * (DIAS_LABORADOS)
                        End If
                    End If

                End If

                ' Added to PGR1 even when 27 is not captured, using whatever Total it already
                ' held.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try


    End Function
#End Region
#End Region

End Class
