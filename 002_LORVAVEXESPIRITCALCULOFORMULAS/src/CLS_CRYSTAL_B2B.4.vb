' Computes payroll concepts for one worker and period by reading and writing items of a shared
' concept collection keyed by code. The main concept is vacation premium "21", whose exempt part
' is split out against a cap of fifteen minimum wages. The same collection also carries the
' simpler concepts 21A, 22, 23, 24, 25, 27, 27B and 27D. p_21_PRIMA_VACACIONAL_ either prices a
' captured premium itself or hands off to the proportional, anniversary or captured variant,
' chosen by company key and gPARAMS02.TipoPrimaVacacional. Most methods add their taxable amount
' to the running item "PGR1", and the premium variants add the exempt amount in "EX21" to "EXEN",
' so those items depend on every call made before in the same run. Each method catches its own
' exceptions, shows the message in a MessageBox and returns Nothing, leaving any values already
' written in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Entry point for concept 21. A captured premium is priced here: a non-zero Cap1 is a day
    ''' count multiplied by daily salary and the worker's premium percentage f_pvaca, and otherwise
    ''' a non-zero Cap2 is taken as a fixed amount. For example, 10 days at 400 a day and 25 percent
    ''' gives a total of 1000. A premium that was not captured is delegated to one of the variants
    ''' below.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lKxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lKxPERIODO As CLS_PERIODO = mPERIODO
            Dim lKxCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exempt ceiling is fifteen times the minimum wage returned for this worker and
            ' period, so a minimum wage of 200 gives a cap of 3000.
            Dim maxExentoVac As Double = MOD_FUNCIONES.GetSalarioMinimo_(lKxTRABAJADOR, lKxPERIODO) * 15
            With lKxCONCEPTO
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap1) * lKxTRABAJADOR.SueldoDiario * (lKxTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap2)
                    Else
                        .Item("21").Total = 0
                    End If
                    ' A zero total skips the split, so EX21, Exento and Gravado keep their earlier
                    ' values. This captured path never adds EX21 to EXEN, unlike the three
                    ' variants below.
                    If .Item("21").Total <> 0 Then
                        ' The test is strictly greater, so a total equal to the cap falls to the
                        ' else branch, which gives the same result: all exempt, nothing taxed.
                        ' With a cap of 3000 and a total of 4000, the else branch makes Exento
                        ' 3000 and Gravado 1000.
                        If maxExentoVac > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - maxExentoVac
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = maxExentoVac
                            .Item("21").Exento = maxExentoVac
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Company key 003 bypasses the parameter setting. Category C (trimmed here)
                    ' uses the anniversary rule, and every 003 worker then returns before the
                    ' dispatch below, so 003 workers of other categories get no premium from this
                    ' branch.
                    If lKxTRABAJADOR.ClaveCompania.Trim = "003" And lKxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lKxTRABAJADOR, lKxPERIODO, lKxCONCEPTO, lKxCONCEPTOSANUALES)
                    End If
                    If lKxTRABAJADOR.ClaveCompania.Trim = "003" Then
                        Return Nothing
                    End If
                    ' Only the values P, A and C select a variant; any other value leaves concept
                    ' 21 untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lKxTRABAJADOR, lKxPERIODO, lKxCONCEPTO, lKxCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lKxTRABAJADOR, lKxPERIODO, lKxCONCEPTO, lKxCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(lKxTRABAJADOR, lKxPERIODO, lKxCONCEPTO, lKxCONCEPTOSANUALES)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional premium. The amount follows the vacation pay already computed in concepts 20
    ''' and 20A, so those must be calculated before this runs. When annual data is supplied, the
    ''' exempt part is limited to what remains of the yearly cap after EX21's annual accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lKxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lKxPERIODO As CLS_PERIODO = mPERIODO
            Dim lKxCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lExentoAnual As Double
            Dim lExentoMaximo As Double
            lExentoMaximo = MOD_FUNCIONES.GetSalarioMinimo_(lKxTRABAJADOR, lKxPERIODO) * 15

            With lKxCONCEPTO
                ' Captured entries take the first non-zero of three values: Cap1 (days priced at
                ' daily salary and f_pvaca percent), Cap2 (a fixed amount) or Cap3 (a percent of
                ' 20 plus 20A).
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap1) * lKxTRABAJADOR.SueldoDiario * (lKxTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap2)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' With 20 at 6000, 20A at 0 and Cap3 of 25, the total is 1500.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (CDbl(.Item("21").Cap3) / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' When not captured, the premium is f_pvaca percent of 20 plus 20A, and Cap1
                    ' is filled with their summed Cap1 so the day count is recorded alongside the
                    ' result.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (lKxTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                If lKxCONCEPTOSANUALES IsNot Nothing Then
                    With lKxCONCEPTOSANUALES.Item("EX21")
                        ' In the first period of the year the whole cap is available. Later, the
                        ' remaining allowance is the cap minus EX21's AcumuladoAnual, so 3000
                        ' minus 2000 leaves 1000.
                        If lKxPERIODO.IsAnioInicio Then
                            lExentoAnual = lExentoMaximo
                        Else
                            ' Comparing the string forms treats values that print the same as
                            ' equal, so a leftover floating difference does not leave a tiny
                            ' exemption.
                            If lExentoMaximo.ToString = .AcumuladoAnual.ToString Then
                                lExentoAnual = 0
                            Else
                                lExentoAnual = lExentoMaximo - .AcumuladoAnual
                            End If
                        End If
                        ' An accumulation above the cap would give a negative allowance; it is
                        ' clamped to zero and handled by the last branch.
                        If lExentoAnual < 0 Then lExentoAnual = 0
                        ' With 1000 remaining, a total of 800 is all exempt, while a total of 1500
                        ' gives Exento 1000, Gravado 500 and adds 500 to PGR1.
                        If lExentoAnual > lKxCONCEPTO.Item("21").Total Then
                            lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        ElseIf lExentoAnual > 0 Then
                            lKxCONCEPTO.Item("EX21").Total = lExentoAnual
                            lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("21").Total - lExentoAnual
                            lKxCONCEPTO.Item("21").Exento = lExentoAnual
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        Else
                            ' When nothing is left, EX21 and Exento are set to 0.01 rather than 0,
                            ' and Gravado takes the full total.
                            lKxCONCEPTO.Item("EX21").Total = 0.01
                            lKxCONCEPTO.Item("21").Exento = 0.01
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total
                        End If
                    End With
                Else
                    ' Without annual data only the per-period cap applies. A total below the cap,
                    ' zero included, is fully exempt.
                    If lExentoMaximo > lKxCONCEPTO.Item("21").Total Then
                        lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                        lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("21").Total - lExentoMaximo
                        lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                        lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                    Else
                        lKxCONCEPTO.Item("EX21").Total = lExentoMaximo
                        lKxCONCEPTO.Item("21").Exento = lExentoMaximo
                        lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                    End If
                End If
                ' This runs on every path, so this period's exempt amount is always added to the
                ' running EXEN total.
                lKxCONCEPTO.Item("EXEN").Total += lKxCONCEPTO.Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary premium. It pays f_vaca days of daily salary at f_pvaca percent, but only in the
    ''' period whose window contains the worker's hiring anniversary in the fiscal year Ejercicio.
    ''' Company 003 with category S (not trimmed here) is redirected to the proportional rule
    ''' instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lind As Double
        Dim ldiasTrab As Integer = 0
        Dim ldiasAniversario As Integer
        'Variable Fecha ingreso
        Dim fechaIngreso As DateTime
        Dim fechaTopeVacaciones As String
        Dim fechaFinVacaciones As DateTime
        Dim fechaFinPeriodo As DateTime
        Dim antes As Boolean = False
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim lKxCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lKxTRABAJADOR As CLS_TRABAJADORc
        Dim lKxPERIODO As CLS_PERIODO
        Dim lParteDecimal As Integer = 0
        Dim rowConfDir As DataRow()
        Dim ldResp1 As Double

        Try
            lKxCONCEPTO = mCONCEPTOS
            lKxTRABAJADOR = mTRABAJADOR
            lKxPERIODO = mPERIODO
            lKxCONCEPTOSANUALES = mCONCEPTOSANUALES

            If lKxTRABAJADOR.ClaveCompania.Trim = "003" And lKxTRABAJADOR.CategoriaFactor = "S" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lKxTRABAJADOR, lKxPERIODO, lKxCONCEPTO, lKxCONCEPTOSANUALES)
            Else

                Dim lExentoMaximo As Double
                lExentoMaximo = MOD_FUNCIONES.GetSalarioMinimo_(lKxTRABAJADOR, lKxPERIODO) * 15

                ' A FechaIngreso holding the default Date value falls back to FechaAlta.
                fechaIngreso = IIf(lKxTRABAJADOR.FechaIngreso = #12:00:00 AM#, lKxTRABAJADOR.FechaAlta, lKxTRABAJADOR.FechaIngreso)

                ' A hire day of 29 in month 2 is moved back one day when the period is not in a
                ' leap year, since that day would not exist when the anniversary text is built for
                ' Ejercicio.
                If lKxPERIODO.IsBisiesto = False And fechaIngreso.Day.ToString = "29" And fechaIngreso.Month.ToString = "2" Then
                    fechaIngreso = fechaIngreso.AddDays(-1)
                End If

                'Ya tenemos la fecha de ingreso
                fechaTopeVacaciones = fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & lKxPERIODO.Ejercicio.ToString.Trim

                ' With frequency PA the window is the payroll period itself and payment is always
                ' allowed, so the premium lands in whichever period contains the anniversary.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fechaFinPeriodo = lKxPERIODO.FechaInicial
                    fechaFinVacaciones = lKxPERIODO.FechaFinal
                    antes = True
                End If

                ' With IM or FM the window is the whole accumulation month MesAcumula, from day 1
                ' to Dias_Mes. Payment is allowed only in the period flagged as month start (IM)
                ' or month end (FM). Any other frequency leaves antes False, so nothing is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    'ENTONCES PROCEDO A DETECTAR EL ANIVERSARIO PARA MENSUAL INICIO Y FINAL
                    fechaFinPeriodo = CDate("1" & "/" & lKxPERIODO.MesAcumula & "/" & lKxPERIODO.Ejercicio)
                    ' These dates, and the anniversary text compared against them below, are
                    ' written as day/month/year text, so they depend on day-first date parsing in
                    ' the current culture.
                    fechaFinVacaciones = CDate(lKxPERIODO.Dias_Mes & "/" & lKxPERIODO.MesAcumula & "/" & lKxPERIODO.Ejercicio)

                    If lKxPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        antes = True
                    End If
                    If lKxPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        antes = True
                    End If
                End If

                ' Integer conversion rounds f_vaca and f_pvaca to a whole number of days and a
                ' whole percent.
                ldiasTrab = lKxTRABAJADOR.f_vaca
                lParteDecimal = lKxTRABAJADOR.f_pvaca
                ' Payment happens only when the hire date is before the window start and the
                ' anniversary falls inside the window, ends included. For example, a worker hired
                ' on day 10 of month 3 in an earlier year is paid in a PA period running from day
                ' 1 to day 15 of month 3.
                If antes And fechaIngreso < fechaFinPeriodo And fechaFinPeriodo <= fechaTopeVacaciones And fechaFinVacaciones >= fechaTopeVacaciones Then

                    lind = DateDiff(DateInterval.Day, fechaIngreso, lKxPERIODO.FechaInicial.AddMonths(-2)) / 365

                    lind = Decimal.Truncate(lind)
                    lind = lind + 1

                    ' For example, 12 days at a daily salary of 500 and 25 percent gives 1500.
                    ' Cap1 records the days used, in the same field the captured paths read as a
                    ' day count.
                    lKxCONCEPTO.Item("21").Total = ldiasTrab * lKxTRABAJADOR.SueldoDiario * (lParteDecimal / 100)
                    lKxCONCEPTO.Item("21").Cap1 = ldiasTrab

                    ' For company key 009 the total becomes a per-day amount (Total / 365) kept in
                    ' Cap3, which is then multiplied by the day count ldiasAniversario.
                    If lKxTRABAJADOR.ClaveCompania.Trim = "009" Then
                        lKxCONCEPTO.Item("21").Cap3 = lKxCONCEPTO.Item("21").Total / 365
                        ldiasAniversario = CLng(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & (Date.Now.Year))) And CBool(lKxPERIODO.FechaFinal >= CDate(fechaIngreso.Day.ToString & "/" & fechaIngreso.Month.ToString & "/" & (Date.Now.Year))))
                        lKxCONCEPTO.Item("21").Total = lKxCONCEPTO.Item("21").Cap3 * ldiasAniversario
                    End If

                    ' This applies the same yearly-allowance split as the proportional rule,
                    ' except that no taxable amount is added to PGR1 here. When nothing is left,
                    ' Gravado is Total minus 0.01.
                    If lKxCONCEPTOSANUALES IsNot Nothing Then
                        With lKxCONCEPTOSANUALES.Item("EX21")
                            If lKxPERIODO.IsAnioInicio Then
                                ldResp1 = lExentoMaximo
                            Else
                                If lExentoMaximo.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    ldResp1 = 0
                                Else
                                    ldResp1 = lExentoMaximo - .AcumuladoAnual
                                End If
                            End If
                            If ldResp1 < 0 Then ldResp1 = 0
                            If ldResp1 > lKxCONCEPTO.Item("21").Total Then
                                lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                                lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                                lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                            ElseIf ldResp1 > 0 Then
                                lKxCONCEPTO.Item("EX21").Total = ldResp1
                                lKxCONCEPTO.Item("21").Exento = ldResp1
                                lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                            ElseIf ldResp1 = 0 Then
                                lKxCONCEPTO.Item("EX21").Total = 0.01
                                lKxCONCEPTO.Item("21").Exento = 0.01
                                lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                            End If
                        End With
                    Else
                        ' Without annual data, a total at or above the cap is split: 4000 against
                        ' 3000 gives Exento 3000, Gravado 1000 and adds 1000 to PGR1. A total
                        ' below the cap is all exempt.
                        If lExentoMaximo <= lKxCONCEPTO.Item("21").Total Then
                            lKxCONCEPTO.Item("EX21").Total = lExentoMaximo
                            lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("21").Total - lExentoMaximo
                            lKxCONCEPTO.Item("21").Exento = lExentoMaximo
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        Else
                            lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        End If
                    End If
                End If

                ' This runs even when the window did not match, in which case EX21 contributes
                ' whatever total it already held.
                With lKxCONCEPTO
                    .Item("EXEN").Total += lKxCONCEPTO.Item("EX21").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured variant. It prices concept 21 only from captured values; an item that was not
    ''' captured keeps its existing Total, which is still split into exempt and taxed parts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lKxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lKxPERIODO As CLS_PERIODO = mPERIODO
            Dim lKxCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lExentoAnual As Double
            Dim lExentoMaximo As Double
            lExentoMaximo = MOD_FUNCIONES.GetSalarioMinimo_(lKxTRABAJADOR, lKxPERIODO) * 15

            With lKxCONCEPTO
                If .Item("21").Capturado Then
                    ' Cap1 is a day count, and Cap2 is overwritten with the worker's f_pvaca so
                    ' the stored percentage matches the one used. When Cap1 is zero, Cap3 is taken
                    ' as the amount.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = lKxTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * lKxTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else 'Si es 0 el dias laborados
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If lKxCONCEPTOSANUALES IsNot Nothing Then
                    With lKxCONCEPTOSANUALES.Item("EX21")
                        ' Unlike the other variants there is no string comparison and no 0.01
                        ' case. An exhausted allowance of 0 reaches the else branch, which leaves
                        ' Exento 0 and the whole total taxed and added to PGR1.
                        If lKxPERIODO.IsAnioInicio Then
                            lExentoAnual = lExentoMaximo
                        Else
                            lExentoAnual = lExentoMaximo - .AcumuladoAnual
                        End If
                        If lExentoAnual < 0 Then lExentoAnual = 0
                        If lExentoAnual > lKxCONCEPTO.Item("21").Total Then
                            lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        Else
                            lKxCONCEPTO.Item("EX21").Total = lExentoAnual
                            lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("21").Total - lExentoAnual
                            lKxCONCEPTO.Item("21").Exento = lExentoAnual
                            lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                        End If

                    End With
                Else
                    ' With a cap of 3000, a total of 2500 is all exempt, while 3500 gives Exento
                    ' 3000 and Gravado 500.
                    If lExentoMaximo > lKxCONCEPTO.Item("21").Total Then
                        lKxCONCEPTO.Item("EX21").Total = lKxCONCEPTO.Item("21").Total
                        lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("21").Total - lExentoMaximo
                        lKxCONCEPTO.Item("21").Exento = lKxCONCEPTO.Item("21").Total
                        lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                    Else
                        lKxCONCEPTO.Item("EX21").Total = lExentoMaximo
                        lKxCONCEPTO.Item("21").Exento = lExentoMaximo
                        lKxCONCEPTO.Item("21").Gravado = lKxCONCEPTO.Item("21").Total - lKxCONCEPTO.Item("21").Exento
                    End If
                End If
                lKxCONCEPTO.Item("EXEN").Total += lKxCONCEPTO.Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prior-year vacation premium. A captured Cap1 becomes the total, which is fully taxed and
    ''' added to PGR1. An item that was not captured keeps and adds its existing Total.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            lKxCONCEPTO = mCONCEPTOS
            With lKxCONCEPTO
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

    ''' <summary>
    ''' Productivity bonus, with no Capturado check. The first non-zero of Cap1, Cap2 and Cap3 sets
    ''' the total, and when all three are zero the existing Total is kept. The amount is fully taxed
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            lKxCONCEPTO = mCONCEPTOS
            With lKxCONCEPTO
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
    ''' The total is taken from Cap1 when captured, then fully taxed and added to PGR1; otherwise
    ''' the existing Total is used.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            lKxCONCEPTO = mCONCEPTOS
            With lKxCONCEPTO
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

    ''' <summary>
    ''' Deduction. The captured Cap1 is stored negated, so a Cap1 of 250 gives a Total and Gravado
    ''' of -250. It is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            lKxCONCEPTO = mCONCEPTOS
            With lKxCONCEPTO
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * (-1)
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 22: the first non-zero capture value sets the total, which is fully
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            lKxCONCEPTO = mCONCEPTOS
            With lKxCONCEPTO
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
    ''' Housing allowance prorated by days worked. Cap1 is a monthly amount divided by a day base
    ''' and multiplied by the days worked.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lKxPERIODO As CLS_PERIODO = mPERIODO
            Dim lKxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' In the general case the day base is the calendar length of the month containing the
            ' period's start date, so it is 28 or 29 for month 2.
            Dim lDiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(lKxPERIODO.FechaInicial), DateAndTime.Month(lKxPERIODO.FechaInicial))
            Dim lDiasTrabajados As Double
            ' Days worked add DVIG, DVAC, SEPD and DPEND and subtract DIASF, DIASP and DIASS, so
            ' those items must already hold this period's values. For example, 15 + 0 + 0 + 0 - 1
            ' gives 14.
            lDiasTrabajados = lKxCONCEPTO.Item("DVIG").Total + lKxCONCEPTO.Item("DVAC").Total + lKxCONCEPTO.Item("SEPD").Total + lKxCONCEPTO.Item("DPEND").Total
            lDiasTrabajados = lDiasTrabajados - (lKxCONCEPTO.Item("DIASF").Total + lKxCONCEPTO.Item("DIASP").Total + lKxCONCEPTO.Item("DIASS").Total)

            With lKxCONCEPTO
                If .Item("27").Capturado Then
                    ' Company 008 is checked first and always uses a 30-day base, so its category
                    ' is ignored. Otherwise category C uses 15 and the rest use the month length;
                    ' for example, a Cap1 of 3000 over 15 days with 14 worked gives 2800.
                    If lKxTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * lDiasTrabajados

                    ElseIf lKxTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = .Item("27").Cap1 / 15 * lDiasTrabajados
                    Else
                        .Item("27").Total = .Item("27").Cap1 / lDiasMes * lDiasTrabajados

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
    ''' Gasoline aid. A captured Cap1 becomes the total, which is fully taxed and added to PGR1;
    ''' otherwise the existing Total is added.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lKxCONCEPTO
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

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lKxCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lKxPERIODO As CLS_PERIODO = mPERIODO
            ' Total is zeroed first, so a transport aid that was not captured adds nothing to
            ' PGR1, unlike 27B, which keeps a prior Total.
            lKxCONCEPTO.Item("27D").Total = 0

            If lKxCONCEPTO.Item("27D").Capturado Then
                lKxCONCEPTO.Item("27D").Total = lKxCONCEPTO.Item("27D").Cap1
            End If

            lKxCONCEPTO.Item("PGR1").Total += lKxCONCEPTO.Item("27D").Total
            lKxCONCEPTO.Item("27D").Exento = 0
            lKxCONCEPTO.Item("27D").Gravado = lKxCONCEPTO.Item("27D").Total - lKxCONCEPTO.Item("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function


End Class
