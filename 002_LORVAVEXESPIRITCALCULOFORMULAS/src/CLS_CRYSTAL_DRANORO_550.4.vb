' Computes payroll perception concepts for vacations, vacation premium, bonuses, incentives and
' rent aid. Each routine reads and writes the Total, Cap1–Cap3, Exento and Gravado fields of items
' in a concept collection keyed by code. Most routines add their Total into "PGR1", and the
' vacation-premium routines add their exempt part into "EXEN". Call order matters:
' p_20A_VacacionesProporcionNom sets concept "21" as captured, so a later p_21_PRIMA_VACACIONAL_
' takes its captured branch, and the proportional premium needs the totals of "20" and "20A" from
' earlier calls. Every routine catches its own exceptions, shows them in a message box, and keeps
' any fields it had already written.
Imports System.Data
Imports System.Math
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region " CONCEPTOS POR PERCEPCION y DEDUCCION "

#Region "PERCEPCIONES : "
    ''' <summary>
    ''' Fills vacation pay "20". When captured, Cap1 is a number of days paid at the daily wage, and
    ''' those days are copied to DVAC.Cap1; otherwise Cap2 is taken as a fixed amount. When not
    ''' captured, the days come from DVAC.Total. Example: Cap1 = 3 and SueldoDiario = 500 give Total
    ''' = 1500, all of it gravado.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim FORMULA As String


            '*** SE CALCULA EN BASE A LO CAPTURADO ***'
            With mvarCONCEPTOS
                If .Item("20").Capturado = True Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mvarTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        ' With Cap1 at zero, Cap2 is used as the amount even if it is also zero,
                        ' so Total becomes 0.
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    '*** SE COPIA DE LOS DIAS DE VACACIONES ***'
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mvarTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                End If
                ' Accumulated with +=, so calling this twice on the same collection in one period
                ' counts the amount twice.
                .Item("PGR1").Total += .Item("20").Total

                ' Nothing is exempt, so Gravado always equals Total.
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With

        Catch ex As Exception
            ' The error is only displayed and not rethrown, so the caller continues with the
            ' partly updated concepts.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Accrues vacation proportionally to paid days. It looks up the yearly vacation days for the
    ''' worker type and seniority, turns them into a daily accrual (days / 365), and multiplies by
    ''' DNOM + DPEND plus an optional extra day. Example: 12 days / 365 ≈ 0.03288, and with 15 paid
    ''' days that is ≈ 0.4932 days; at a wage of 500 the Total is ≈ 246.58.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mvarPERIODO As CLS_PERIODO = mPERIODO

                'LEO PARA OBTENER LOS DIAS DE VACACIONES QUE LE CORRESPONDEN'
                Dim ROWS_DIAS_VAC() As DataRow
                Dim DIAS_DEL_MES As Integer

                Dim DIAS_VAC As Integer = 0
                Dim PORCENTAJE_PRIMA As Double = 0
                Dim ANTIGUEDAD As Integer = 0
                Dim DIAS_VACACIONES As Double = 0
                '*** SE OBTIENEN LOS DIAS DEL MES ***'
                DIAS_DEL_MES = Date.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
                Dim DIAS_AGUI As Integer = 0
                ' The extra day is given only when all of these hold: a 31-day month, a period
                ' category starting with "Q", the period closing the month, a worker type starting
                ' with "C", and PagoConfianza switched on.
                If DIAS_DEL_MES = 31 And Mid(mvarPERIODO.Categoria, 1, 1) = "Q" And mvarPERIODO.IsMesFin = True And Mid(mvarTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    If gPARAMS02.PagoConfianza = True Then DIAS_AGUI = 1
                End If


                ' Completed years plus one. A hire late in one year with a period ending early in
                ' the next gives 0 + 1 = 1.
                ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The filter compares antiguedad as a quoted string built from the computed
                ' seniority. When no row matches, DIAS_VACACIONES stays 0, so both "21".Cap1 and
                ' "20A".Total come out as 0.
                ROWS_DIAS_VAC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")

                If ROWS_DIAS_VAC.Length > 0 Then

                    ' Only the first matching row is read.
                    DIAS_VAC = ROWS_DIAS_VAC(0).Item("dias_vacaciones")
                    PORCENTAJE_PRIMA = ROWS_DIAS_VAC(0).Item("porcentaje_prima")
                    DIAS_VACACIONES = DIAS_VAC / 365
                End If
                '*** GUARDO LOS DIAS CAPTURADOS PARA QUE SE DESPLIEGUE SEGUN DIAS AGUI ***'
                .Item("21").Cap1 = DIAS_VACACIONES * (.Item("DNOM").Total + .Item("DPEND").Total + DIAS_AGUI)
                .Item("21").Capturado = True
                '*** LE CALCULO LOS DIAS QUE GANA PROPORCIONALMENTE ***'
                .Item("20A").Cap1 = DIAS_VACACIONES
                .Item("20A").Total = DIAS_VACACIONES * (.Item("DNOM").Total + .Item("DPEND").Total + DIAS_AGUI) * mvarTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium "21". A captured premium is priced here and split
    ''' against a 15-day limit. Otherwise the work goes by company key and
    ''' gPARAMS02.TipoPrimaVacacional: "P" goes to proportional, "A" to anniversary and "C" to
    ''' captured. Any other value leaves "21" unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mvarPERIODO As CLS_PERIODO = mPERIODO
            Dim mvarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' SE OBTIENE EL LIMITE EXCEDENTE POR SER DE CONFIANZA
            Dim LIMITE_EXCEDENTE As Double = IIf(mvarCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mvarCONCEPTOS
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Example: Cap1 = 6 days, SueldoDiario = 500 and f_pvaca = 25 give 6 × 500
                        ' × 0.25 = 750.
                        .Item("21").Total = .Item("21").Cap1 * mvarTRABAJADOR.SueldoDiario * (mvarTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If
                    ' EX21 is reset first, so a zero premium leaves EX21 at 0 and Exento and
                    ' Gravado unchanged.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' A premium below the limit is fully exempt; otherwise exactly the limit
                        ' is exempt and the rest is gravado. Example with a limit of 1500: a Total
                        ' of 750 gives Exento 750 and Gravado 0, and a Total of 2000 gives Exento
                        ' 1500 and Gravado 500.
                        If LIMITE_EXCEDENTE > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - LIMITE_EXCEDENTE)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = LIMITE_EXCEDENTE
                            .Item("21").Exento = LIMITE_EXCEDENTE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Company "003" with CategoriaFactor "C" always goes to the anniversary
                    ' routine. Company "003" with any other category gets nothing from this
                    ' branch.
                    If mvarTRABAJADOR.ClaveCompania.Trim = "003" And mvarTRABAJADOR.CategoriaFactor.Trim = "C" Then p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mvarTRABAJADOR, mvarPERIODO, mvarCONCEPTOS, mvarCONCEPTOSANUALES)

                    '' SI LA COMPAÑIA ES 003 LA PRIMA VAC SE DA EN EL MES DE DICIEMBRE ''
                    If mvarTRABAJADOR.ClaveCompania.Trim <> "003" Then

                        ' Comparisons are exact, so a lowercase or padded TipoPrimaVacacional
                        ' matches none of the branches.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mvarTRABAJADOR, mvarPERIODO, mvarCONCEPTOS, mvarCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mvarTRABAJADOR, mvarPERIODO, mvarCONCEPTOS, mvarCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mvarTRABAJADOR, mvarPERIODO, mvarCONCEPTOS, mvarCONCEPTOSANUALES)
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices "21" from captured data or as f_pvaca percent of the vacation pay already in "20" and
    ''' "20A". It then limits the exempt part to the yearly allowance still unused, taken from the
    ''' annual EX21 accumulation, and adds the exempt part to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mvarPERIODO As CLS_PERIODO = mPERIODO
                Dim mvarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' SE OBTIENE EL LIMITE EXCEDENTE POR SER DE CONFIANZA
                Dim LIMITE_EXCEDENTE As Double = IIf(mvarCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mvarCONCEPTO As CLS_CONCEPTO
                '*** EL RVE EXCEDENTE PROPORCIONAL A LOS DIAS GANADOS DEL TRABAJADOR ANUALMENTE ***'
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mvarTRABAJADOR.SueldoDiario * (mvarTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                ' Cap3 acts as a percentage of vacation pay. Example: "20" = 1500,
                                ' "20A" = 246.58 and Cap3 = 25 give 436.645.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If

                Else
                    ' Depends on p_20 and p_20A having already run for this period; otherwise
                    ' their old or zero totals are used.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mvarTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                Dim DIFERENCIA As Double = 0
                ' When annual data is given, the cap is the unused part of the yearly limit rather
                ' than the full limit.
                If Not mvarCONCEPTOSANUALES Is Nothing Then
                    'LEO PARA OBTENER EL PORCENTAJE DE PRIMA VACACIONAL'
                    mvarCONCEPTO = mvarCONCEPTOSANUALES("EX21")
                    ' In the first period of the year the full limit is available and the annual
                    ' accumulation is ignored.
                    If mvarPERIODO.IsAnioInicio = True Then
                        DIFERENCIA = LIMITE_EXCEDENTE

                    Else
                        ' The limit and the accumulated amount count as equal when their text
                        ' forms match; otherwise the remaining allowance is their difference.
                        If LIMITE_EXCEDENTE.ToString = mvarCONCEPTO.AcumuladoAnual.ToString Then
                            DIFERENCIA = 0
                        Else
                            DIFERENCIA = LIMITE_EXCEDENTE - mvarCONCEPTO.AcumuladoAnual
                        End If
                    End If
                    ' An overdrawn allowance is clamped to zero, so nothing is exempt and the
                    ' whole premium is gravado.
                    If DIFERENCIA < 0 Then
                        DIFERENCIA = 0
                    End If
                    ' Example: limit 1500 and accumulated 1200 leave 300. A Total of 436.645 then
                    ' gives Exento 300 and Gravado 136.645, while a Total of 200 is fully exempt.
                    If DIFERENCIA > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total

                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If DIFERENCIA > 0 Then
                            .Item("EX21").Total = DIFERENCIA
                            .Item("21").Exento = DIFERENCIA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else

                    ' Without annual data, each period is split against the full limit as in
                    ' p_21_PRIMA_VACACIONAL_.
                    If LIMITE_EXCEDENTE > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - LIMITE_EXCEDENTE)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = LIMITE_EXCEDENTE
                        .Item("21").Exento = LIMITE_EXCEDENTE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' EXEN is increased on every call, whichever branch set EX21.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the window that contains the worker's anniversary. For "PA" the
    ''' window is the period dates; for "IM" and "FM" it is the calendar month of MesAcumula, paid
    ''' only in the period that opens or closes that month. The amount is f_vaca days × SueldoDiario
    ''' × f_pvaca / 100, split against the remaining or full exemption limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mvarPERIODO As CLS_PERIODO = mPERIODO
                Dim mvarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' CategoriaFactor is compared without Trim here, unlike in the caller, so a padded
                ' "S" does not redirect.
                If mvarTRABAJADOR.ClaveCompania.Trim = "003" And mvarTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mvarTRABAJADOR, mvarPERIODO, mvarCONCEPTOS, mvarCONCEPTOSANUALES)
                    Exit Function
                End If

                Dim HASTA As String
                Dim mvarCONCEPTO As CLS_CONCEPTO
                Dim ANIVERSARIO As Date

                Dim ROWS_DIAS_VAC() As DataRow
                Dim DIFERENCIA As Double = 0
                Dim ANTIGUEDADAUMENTO As Integer = 0
                Dim PORCENTAJE_PRIMA As Integer = 0
                ' SE OBTIENE EL LIMITE EXCEDENTE POR SER DE CONFIANZA
                Dim LIMITE_EXCEDENTE As Double = IIf(mvarCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                '*** VERIFICO SI DEBO PAGAR PRIMA VACACIONAL POR ANIVERSARIO O POR PERIODO ***'


                ANIVERSARIO = IIf(mvarTRABAJADOR.FechaIngreso = Nothing, mvarTRABAJADOR.FechaAlta, mvarTRABAJADOR.FechaIngreso)
                ' In a non-leap period a 29 February anniversary is moved to 28 February, so that
                ' HASTA is a valid date.
                If mvarPERIODO.IsBisiesto = False Then
                    If ANIVERSARIO.Day.ToString = "29" And ANIVERSARIO.Month.ToString = "2" Then ANIVERSARIO = ANIVERSARIO.AddDays(-1)
                End If
                ' HASTA is built day/month/year, so parsing it with CDate relies on a day-first
                ' date culture.
                HASTA = ANIVERSARIO.Day.ToString & "/" & ANIVERSARIO.Month.ToString & "/" & mvarPERIODO.Ejercicio.ToString.Trim
                Dim mvarMESINICIO As Date
                Dim mvarMESFIN As Date
                Dim VALOR_APLICA As Boolean = False
                ' With any frequency other than "PA", "IM" or "FM", VALOR_APLICA stays False and
                ' nothing is paid. EXEN still receives the current EX21 below.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mvarMESINICIO = mvarPERIODO.FechaInicial
                    mvarMESFIN = mvarPERIODO.FechaFinal
                    VALOR_APLICA = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' The month runs from day 1 to Dias_Mes of MesAcumula in the Ejercicio year.
                    mvarMESINICIO = "1" & "/" & mvarPERIODO.MesAcumula & "/" & mvarPERIODO.Ejercicio
                    mvarMESFIN = mvarPERIODO.Dias_Mes & "/" & mvarPERIODO.MesAcumula & "/" & mvarPERIODO.Ejercicio
                    If mvarPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        VALOR_APLICA = True
                    End If
                    If mvarPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        VALOR_APLICA = True
                    End If
                End If

                ANTIGUEDADAUMENTO = mvarTRABAJADOR.f_vaca
                PORCENTAJE_PRIMA = mvarTRABAJADOR.f_pvaca

                ' Requires the hire date to be before the window and this year's anniversary to
                ' fall inside it. Example: hire date 10/03/2015, Ejercicio 2024 and a "PA" period
                ' from 01/03/2024 to 15/03/2024 put HASTA at 10/03/2024, inside the window, so the
                ' premium is paid.
                If VALOR_APLICA = True And ANIVERSARIO < mvarMESINICIO And mvarMESINICIO <= CDate(HASTA) And mvarMESFIN >= CDate(HASTA) Then

                    DIFERENCIA = DateDiff(DateInterval.Day, ANIVERSARIO, mvarPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365

                    DIFERENCIA = Decimal.Truncate(DIFERENCIA)
                    DIFERENCIA = DIFERENCIA + 1
                    ' Example: f_vaca = 12, SueldoDiario = 500 and f_pvaca = 25 give 12 × 500 ×
                    ' 0.25 = 1500, with Cap1 = 12.
                    .Item("21").Total = ANTIGUEDADAUMENTO * mvarTRABAJADOR.SueldoDiario * (PORCENTAJE_PRIMA / 100)
                    .Item("21").Cap1 = ANTIGUEDADAUMENTO
                    '' PARA LA COMPANIA 009
                    If mvarTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 holds the daily share of the yearly premium.
                        ' Example: 1500 / 365 ≈ 4.11.
                        .Item("21").Cap3 = .Item("21").Total / 365

                        Dim DIAS_GANADOS As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(ANIVERSARIO.Day.ToString & "/" & ANIVERSARIO.Month.ToString & "/" & Date.Now.Year)) And (mvarPERIODO.FechaFinal >= CDate(ANIVERSARIO.Day.ToString & "/" & ANIVERSARIO.Month.ToString & "/" & Date.Now.Year))
                        .Item("21").Total = .Item("21").Cap3 * DIAS_GANADOS
                    End If
                    ' Uses the same remaining-allowance split as the proportional routine, with
                    ' the text compare trimmed on both sides.
                    If Not mvarCONCEPTOSANUALES Is Nothing Then
                        'LEO PARA OBTENER EL PORCENTAJE DE PRIMA VACACIONAL'
                        mvarCONCEPTO = mvarCONCEPTOSANUALES("EX21")


                        If mvarPERIODO.IsAnioInicio = True Then
                            DIFERENCIA = LIMITE_EXCEDENTE
                        Else

                            If LIMITE_EXCEDENTE.ToString.Trim = mvarCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                DIFERENCIA = 0
                            Else
                                DIFERENCIA = LIMITE_EXCEDENTE - mvarCONCEPTO.AcumuladoAnual
                            End If

                        End If
                        If DIFERENCIA < 0 Then
                            DIFERENCIA = 0
                        End If
                        If DIFERENCIA > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total

                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If DIFERENCIA > 0 Then
                                .Item("EX21").Total = DIFERENCIA
                                .Item("21").Exento = DIFERENCIA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf DIFERENCIA = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data, a premium at or above the limit exempts exactly the
                        ' limit and adds the excess to PGR1. Example: Total 2000 and limit 1500
                        ' give Exento 1500, Gravado 500 and PGR1 + 500.
                        If LIMITE_EXCEDENTE <= .Item("21").Total Then

                            .Item("EX21").Total = LIMITE_EXCEDENTE
                            .Item("PGR1").Total += (.Item("21").Total - LIMITE_EXCEDENTE)
                            .Item("21").Exento = LIMITE_EXCEDENTE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even outside the anniversary window, adding whatever EX21 already held.
                mCONCEPTOS.Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses only captured values. With Cap1 at zero, Cap3 is the amount; otherwise Cap2 is
    ''' overwritten with f_pvaca and Total = Cap1 × SueldoDiario × Cap2 / 100. When "21" is not
    ''' captured, its existing Total is still split and its exempt part is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mvarPERIODO As CLS_PERIODO = mPERIODO
                Dim mvarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mvarCONCEPTO As CLS_CONCEPTO
                Dim DIFERENCIA As Double = 0
                ' SE OBTIENE EL LIMITE EXCEDENTE POR SER DE CONFIANZA
                Dim LIMITE_EXCEDENTE As Double = IIf(mvarCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 = 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    Else
                        .Item("21").Cap2 = mvarTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mvarTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    End If
                End If
                If Not mvarCONCEPTOSANUALES Is Nothing Then
                    'LEO PARA OBTENER EL PORCENTAJE DE PRIMA VACACIONAL'
                    mvarCONCEPTO = mvarCONCEPTOSANUALES("EX21")

                    ' Unlike the other two routines, there is no text-equality shortcut; the
                    ' remaining allowance is always the plain difference.
                    If mvarPERIODO.IsAnioInicio = True Then
                        DIFERENCIA = LIMITE_EXCEDENTE
                    Else
                        DIFERENCIA = LIMITE_EXCEDENTE - mvarCONCEPTO.AcumuladoAnual
                    End If

                    If DIFERENCIA < 0 Then
                        DIFERENCIA = 0
                    End If
                    If DIFERENCIA > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total

                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If DIFERENCIA > 0 Then
                            .Item("EX21").Total = DIFERENCIA
                            .Item("21").Exento = DIFERENCIA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    If LIMITE_EXCEDENTE > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - LIMITE_EXCEDENTE)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = LIMITE_EXCEDENTE
                        .Item("21").Exento = LIMITE_EXCEDENTE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds the exempt part to EXEN whichever branch set EX21.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the captured Cap1 as the amount of "21A". Exento is forced to 0, so the whole amount
    ''' is gravado and is added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    '*** EXENTO *** '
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

    ''' <summary>
    ''' Uses the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' zero, Total keeps its previous value, which is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured Cap1 is the amount. Otherwise the existing Total is added to PGR1 and treated as
    ''' fully gravado.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado = True Then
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
    ''' <summary>
    ''' Stores the captured Cap1 as a negative amount and does not add it to PGR1. Example: Cap1 =
    ''' 200 gives Total -200 and Gravado -200.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                '*** EXENTO *** '
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept "22", with the amount
    ''' fully gravado.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Prorates a captured monthly rent aid over the days worked. Company "008" divides by 30,
    ''' CategoriaFactor "C" by 15, and all others by the calendar days of the month of FechaInicial.
    ''' Example: Cap1 = 3000 and 15 base days in a 31-day month give ≈ 1451.61, while company "008"
    ''' gets 1500.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mvarPERIODO As CLS_PERIODO = mPERIODO
                Dim mvarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim DIAS_DEL_MES As Integer = Date.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
                Dim DIAS_BASE As Double
                ' The base days are the sum of DVIG, DVAC, SEPD and DPEND.
                DIAS_BASE = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                ' DIASF, DIASP and DIASS are subtracted from the base, so enough absence days can
                ' make the base, and the aid, zero or negative.
                DIAS_BASE = DIAS_BASE - (.Item("DIASF").Total + (.Item("DIASP").Total) + (.Item("DIASS").Total))

                If .Item("27").Capturado = True Then
                    If mvarTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DIAS_BASE
                    Else
                        If mvarTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * DIAS_BASE
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / DIAS_DEL_MES) * DIAS_BASE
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
#End Region

#End Region


End Class
