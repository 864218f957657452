' Computes the payroll concepts for vacation pay, proportional vacation, vacation premium,
' prior-year vacation premium, productivity award, gratification, overpayment discount, incentive
' and rent help. Every method reads and writes entries of one shared CLS_COLLECTION_CONCEPTOS,
' keyed by code strings. Each method sets its concept's Total, splits it into Exento and Gravado,
' and most add it into the running "PGR1" entry. p_21_PRIMA_VACACIONAL_ sends work to a
' proportional, anniversary or captured variant chosen by gPARAMS02 and the worker's company and
' category. Those variants read "20" and "20A" and cap the exempt part through "EX21" and "EXEN",
' so vacation concepts must be computed first. Each method catches its own errors and shows them
' in a message box instead of raising them, so entries already written stay as they are.
Imports System.Data.SqlClient

Imports CONSTANTES_PROCNOM

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO


    '==============================================================================================
    '==  20_VACACIONES_
    '==============================================================================================
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When "20" was captured, Cap1 counts vacation days and is priced at the daily wage: Cap1
        ' = 6 with SueldoDiario = 500 gives Total 3000, and the 6 days are copied into
        ' "DVAC".Cap1. A zero Cap1 makes Cap2 a fixed amount. When not captured, the days come
        ' from "DVAC".Total; if that is zero or less, Total keeps whatever value it already had.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' "PGR1" accumulates across methods, so running this method twice in one
                    ' calculation adds the amount twice.
                    .Item("PGR1").Total += .Item("20").Total
                    ' Vacation pay has no exempt part, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ' 20A	    Vacaciones Proporcionales
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds a per-day vacation accrual from the benefits table and prices it over the paid
        ' days of the period. It also writes "21" as captured, which steers the later premium
        ' calculation.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim dias_por_ejercicios As Double
                        Dim dias_vacaciones As Integer, porcen_prima As Double, dias As Double
                        Dim dias_mes As Integer
                        ' DIAgratis adds one extra paid day to the proportional formula when the
                        ' conditions on the next line hold.
                        Dim ano As Integer, DIAgratis As Integer = 0

                        dias_mes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        ' The extra day is granted only when all of these hold: the month of
                        ' FechaInicial has 31 days, the period category starts with "Q", the
                        ' period is the month's closing one, the worker type starts with "C", and
                        ' PagoConfianza is set.
                        If dias_mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DIAgratis = 1

                        ' Completed years of service plus one. Someone hired in December 2020
                        ' with a period ending in January 2021 gets ano = 1.
                        ano = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        ' The filter runs on the in-memory DataTable by worker type and the
                        ' computed seniority value. Single quotes in the worker type are doubled
                        ' so the filter expression stays valid.
                        Dim row As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ano & "'")
                        dias_vacaciones = 0
                        porcen_prima = 0
                        dias_por_ejercicios = 0
                        ' With no matching row, the days, the percentage and the daily fraction
                        ' all stay 0, so "21".Cap1 and "20A".Total both end up 0.
                        If row.Length > 0 Then
                            dias_vacaciones = row(0)("dias_vacaciones")
                            porcen_prima = row(0)("porcentaje_prima")

                            ' Spreads the yearly entitlement over calendar days: 12 vacation days
                            ' give 12 / 365 ≈ 0.032877 days earned per day.
                            dias_por_ejercicios = dias_vacaciones / 365
                        End If
                        ' Marking "21" as captured with the daily fraction in Cap1 means
                        ' p_21_PRIMA_VACACIONAL_ later takes its captured branch and prices Cap1 ×
                        ' SueldoDiario × f_pvaca / 100.
                        mCONCEPTOS.Item("21").Cap1 = dias_por_ejercicios
                        mCONCEPTOS.Item("21").Capturado = True
                        mCONCEPTOS.Item("20A").Cap1 = dias_por_ejercicios
                        ' Example: 0.032877 × (15 DNOM + 0 DPEND + 1 extra day) × 400 daily wage ≈
                        ' 210.41.
                        mCONCEPTOS.Item("20A").Total = dias_por_ejercicios * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DIAgratis) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    '==============================================================================================
    '==  21_PRIMA_VACACIONAL_
    '==============================================================================================
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The exemption cap is fifteen times either the daily UMA or the daily
                        ' minimum wage, chosen by the concept's Exento_UMA flag. IIf evaluates
                        ' both arguments before choosing.
                        Dim EXENTO_MAX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                ' Example: Cap1 = 12 days, SueldoDiario = 400 and f_pvaca = 25
                                ' give 12 × 400 × 0.25 = 1200. Cap2 is used as a fixed amount only
                                ' when Cap1 is zero.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If

                            ' Resetting "EX21" first means a zero or negative Total leaves nothing
                            ' exempt on this path.
                            .Item("EX21").Total = 0
                            If .Item("21").Total > 0 Then
                                If .Item("21").Total <> 0 Then
                                    ' With a cap of 1500 and a Total of 1200, all 1200 is exempt.
                                    ' With a Total of 2000, Exento is 1500 and Gravado is 500.
                                    ' This captured path does not add "EX21" into "EXEN"; the
                                    ' variant methods do that themselves.
                                    If EXENTO_MAX > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += .Item("21").Total - EXENTO_MAX
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = EXENTO_MAX
                                        .Item("21").Exento = EXENTO_MAX
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If

                        Else

                            ' Without a capture, company "003" runs the anniversary rule only for
                            ' category "C"; other "003" categories get no premium from this
                            ' method. Every other company uses the configured TipoPrimaVacacional,
                            ' and a value other than "P", "A" or "C" leaves "21" untouched.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                                Select Case gPARAMS02.TipoPrimaVacacional
                                    Case "P"
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Case "A"
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Case "C"
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End Select
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim prima_vacacional As Double, dias As Double, dias_vacaciones, porcen_prima As Double, vac_prop_no_pag As Double
                        Dim ano As Integer
                        Dim EXENTO_MAX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim exento_ejercicio As Double

                        ' In the captured branch, Cap1 is days priced at the premium percentage,
                        ' Cap2 is a fixed amount, and Cap3 is a percentage of the vacation pay.
                        ' For example, "20" = 3000 and "20A" = 210 with Cap3 = 25 give 802.5. The
                        ' first nonzero of these three wins.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' Without a capture, the premium is f_pvaca percent of regular plus
                            ' proportional vacation pay. Cap1 records the combined days, or daily
                            ' fraction, behind it.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If
                        Dim COVI As CLS_CONCEPTO
                        ' With annual totals available, the exemption left for the year is the cap
                        ' minus the "EX21" already accumulated in the year. The first period of
                        ' the year gets the full cap.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            COVI = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                exento_ejercicio = EXENTO_MAX
                            Else
                                If EXENTO_MAX.ToString = COVI.AcumuladoAnual.ToString Then
                                    exento_ejercicio = 0
                                Else
                                    exento_ejercicio = EXENTO_MAX - COVI.AcumuladoAnual
                                End If
                            End If

                            If exento_ejercicio < 0 Then exento_ejercicio = 0

                            ' With 1000 of exemption left, a Total of 802.5 is fully exempt, and a
                            ' Total of 1500 splits into 1000 exempt and 500 taxable. With nothing
                            ' left, the whole Total is taxable.
                            If exento_ejercicio > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf exento_ejercicio > 0 Then
                                .Item("EX21").Total = exento_ejercicio
                                .Item("21").Exento = exento_ejercicio
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else
                            ' Without annual totals, only the per-period cap applies.
                            If EXENTO_MAX > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_MAX
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTO_MAX
                                .Item("21").Exento = EXENTO_MAX
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' "EXEN" gathers the exempt premium of this period.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim prima_vacacional As Double, dias As Double, dias_vacaciones As Integer = 0, porcen_prima As Integer = 0, vac_prop_no_pag As Integer = 0
                        Dim primer_ingreso As DateTime
                        Dim aniversario As Double, ano As Integer
                        Dim EXENTO_MAX As Double
                        Dim exento_ejercicio As Double
                        Dim talFecha As String

                        Dim dia_inicial As Date
                        Dim dia_final As Date
                        Dim GeneraPrima As Boolean = False
                        ' For company "003" with category "S", the whole calculation is handed to
                        ' the proportional rule, which also does the "EXEN" update. The rest of
                        ' this method is skipped.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            EXENTO_MAX = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            '========================================================================
                            '===  obtiene la prima, el dia exacto de la genera
                            '========================================================================
                            'revisar la fecha de ingreso del trabajador 
                            primer_ingreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' In a non-leap fiscal year, a 29 February hire date is moved to the
                            ' 28th so that the anniversary built below is a real date.
                            If mPERIODO.IsBisiesto = False And primer_ingreso.Day.ToString = "29" And primer_ingreso.Month.ToString = "2" Then _
                                primer_ingreso = primer_ingreso.AddDays(-1)

                            talFecha = primer_ingreso.Day.ToString & "/" & primer_ingreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            '========================================================================
                            '===  si el trabajador paga prima anualmente, pagar prima el 1,15
                            '========================================================================
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                dia_inicial = mPERIODO.FechaInicial
                                dia_final = mPERIODO.FechaFinal
                                GeneraPrima = True
                            End If

                            '========================================================================
                            '===  si el trabajador paga prima mensualmente
                            '========================================================================
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                dia_inicial = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                dia_final = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then GeneraPrima = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then GeneraPrima = True
                            End If

                            dias_vacaciones = mTRABAJADOR.f_vaca
                            porcen_prima = mTRABAJADOR.f_pvaca

                            ' The premium is paid only when the worker was hired before the window
                            ' opens and this year's anniversary falls inside the window, bounds
                            ' included. A worker whose anniversary lands mid-month is paid in the
                            ' one period whose window holds that day.
                            If GeneraPrima And primer_ingreso < dia_inicial And dia_inicial <= CDate(talFecha) And dia_final >= CDate(talFecha) Then
                                'determinar el ano
                                aniversario = DateDiff(DateInterval.Day, primer_ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                aniversario = Decimal.Truncate(aniversario)
                                aniversario += 1

                                ' Example: 12 days × 400 daily wage × 25 / 100 = 1200.
                                .Item("21").Total = dias_vacaciones * mTRABAJADOR.SueldoDiario * (porcen_prima / 100)
                                .Item("21").Cap1 = dias_vacaciones
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    Dim dias_aplica As Integer
                                    dias_aplica = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(primer_ingreso.Day.ToString & "/" & primer_ingreso.Month.ToString & "/" & Date.Now.Year)) And mPERIODO.FechaFinal >= CDate(primer_ingreso.Day.ToString & "/" & primer_ingreso.Month.ToString & "/" & Date.Now.Year)
                                    .Item("21").Total = .Item("21").Cap3 * dias_aplica

                                End If
                                ' The exemption split below follows the same rules as in the
                                ' proportional method: the yearly remainder when annual totals
                                ' exist, otherwise the per-period cap.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim COVI As CLS_CONCEPTO

                                    COVI = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        exento_ejercicio = EXENTO_MAX
                                    Else
                                        If EXENTO_MAX.ToString.Trim = COVI.AcumuladoAnual.ToString.Trim Then
                                            exento_ejercicio = 0
                                        Else
                                            exento_ejercicio = EXENTO_MAX - COVI.AcumuladoAnual
                                        End If
                                    End If

                                    If exento_ejercicio < 0 Then exento_ejercicio = 0

                                    If exento_ejercicio > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    ElseIf exento_ejercicio > 0 Then
                                        .Item("EX21").Total = exento_ejercicio
                                        .Item("21").Exento = exento_ejercicio
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    ElseIf exento_ejercicio = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If
                                Else
                                    If EXENTO_MAX > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += .Item("21").Total - EXENTO_MAX
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = EXENTO_MAX
                                        .Item("21").Exento = EXENTO_MAX
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If

                            ' This line runs whether or not a premium was generated, adding the
                            ' current "EX21".Total into "EXEN".
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim EXENTO_MAX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim exento_ejercicio As Double
                        ' Captured days in Cap1 are priced with the worker's f_pvaca, which is
                        ' also stored into Cap2. Otherwise Cap3 is taken as a fixed amount. When
                        ' "21" is not captured, Total keeps its prior value.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        Dim COVI As CLS_CONCEPTO
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            COVI = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                exento_ejercicio = EXENTO_MAX
                            Else
                                exento_ejercicio = EXENTO_MAX - COVI.AcumuladoAnual
                            End If

                            If exento_ejercicio < 0 Then exento_ejercicio = 0

                            If exento_ejercicio > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf exento_ejercicio > 0 Then
                                .Item("EX21").Total = exento_ejercicio
                                .Item("21").Exento = exento_ejercicio
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else
                            If EXENTO_MAX > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_MAX
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTO_MAX
                                .Item("21").Exento = EXENTO_MAX
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '==============================================================================================
    '==  21A_P_VACACION_EJER_ANT_
    '==============================================================================================
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is the amount. Otherwise Total keeps its prior value, which is
                ' still added to "PGR1" and treated as fully taxable.
                If .Item("21A").Capturado Then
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

    '==============================================================================================
    '==  22_PREMIOxPRODUCTIVIDAD_
    '==============================================================================================
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount, whether or not the
                ' concept is flagged as captured. If all three are zero, Total is left as it was.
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

    '==============================================================================================
    '==  23_GRATIFICACION_10_MAYO_
    '==============================================================================================
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is the gratification amount. It is fully taxable and added to
                ' "PGR1".
                If .Item("23").Capturado Then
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


    '==============================================================================================
    '==  24_DESCUENTO_PAGO_EN_EXCESO_
    '==============================================================================================
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' The captured amount is stored negated, so Total and Gravado are both
                    ' negative. This concept is not added into "PGR1".
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    '==============================================================================================
    '== 25_INCENTIVO_
    '=============================================================================================
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same priority as the productivity award: the first nonzero capture field wins
                ' and the result is fully taxable.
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

    '==============================================================================================
    '==  27_AYUDA_RENTA_
    '===============================================================================================
    'obtener los dias trabajados del periodo (DIAST)    vigentes + vacaciones + pend + sep
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim dias_mes As Integer
                    Dim dias_trabajados As Double
                    ' The day count of the month holding FechaInicial is the divisor for the
                    ' general case below.
                    dias_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Days worked are valid, vacation, "SEPD" and pending days, minus the three
                    ' deduction day counts.
                    dias_trabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    dias_trabajados -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                    With mTRABAJADOR
                        ' The captured Cap1 is prorated by days worked. Company "008" divides by
                        ' 30: 3000 / 30 × 28 = 2800. Category "C" divides by 15: 3000 / 15 × 15 =
                        ' 3000. Anyone else divides by the month length: 3000 / 28 × 20 ≈ 2142.86.
                        ' A non-captured concept keeps its prior Total.
                        If mCONCEPTOS.Item("27").Capturado Then
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 30 * dias_trabajados
                            Else
                                If .CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 15 * dias_trabajados
                                Else
                                    mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / dias_mes * dias_trabajados
                                End If
                            End If
                        End If
                    End With
                    ' The rent help is fully taxable and joins the "PGR1" accumulation.
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class 'CLS_CRYSTAL_LANRANIA_512
