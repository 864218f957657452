' Computes payroll concept amounts for a worker and period by reading and writing entries of a
' shared concept collection keyed by text codes. The vacation-premium code "21" is split into an
' exempt part (mirrored in "EX21" and added to "EXEN") and a taxable part, and any excess is
' pushed into the "PGR1" accumulator. The exempt limit is always fifteen times the value from
' GetSalarioMinimo_; when an annual collection is supplied, the limit is reduced by the exemption
' already accumulated in the year. Several other concepts take captured amounts or simple
' proportional formulas and are marked fully taxable. Each routine catches its own exceptions,
' shows the message in a dialog and returns without rethrowing, so entries updated before the
' failure keep their new values.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.Datos
Imports LORVAVEX.Datos.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports MINETRA_LOGIC.ClasesGenericas

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "Agregados"
    ''' <summary>
    ''' Entry point for concept "21": a captured concept is priced here directly, otherwise the
    ''' routine hands off to the proportional, anniversary or captured variant according to company,
    ''' category and the global TipoPrimaVacacional setting.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO
            Dim lo_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Exempt limit is fifteen minimum wages, e.g. a minimum wage of 100 gives a limit of
            ' 1500.
            Dim lo_TOPE_EXENTO As Double = GetSalarioMinimo_(lo_TRABAJADOR, lo_PERIODO) * 15

            ' Captured values take priority in this order: Cap1 as a number of days priced at the
            ' daily wage and the worker's premium percentage, then Cap2 as a ready amount, else
            ' zero.
            If lo_CONCEPTOS("21").Capturado = True Then
                If (lo_CONCEPTOS("21").Cap1 <> 0) Then
                    ' Example: Cap1 of 12 days, daily wage 500 and f_pvaca 25 give 12 × 500 × 0.25
                    ' = 1500.
                    lo_CONCEPTOS("21").Total = lo_CONCEPTOS("21").Cap1 * lo_TRABAJADOR.SueldoDiario * (lo_TRABAJADOR.f_pvaca / 100)
                ElseIf (lo_CONCEPTOS("21").Cap2 <> 0) Then
                    lo_CONCEPTOS("21").Total = (lo_CONCEPTOS("21").Cap2)
                Else
                    lo_CONCEPTOS("21").Total = 0
                End If

                ' A zero total leaves Exento, Gravado and EX21 as they were.
                If lo_CONCEPTOS("21").Total <> 0 Then
                    ' Below the limit the whole premium is exempt; at or above it the exemption is
                    ' capped, e.g. total 2000 with limit 1500 gives Exento 1500 and Gravado 500.
                    If lo_TOPE_EXENTO > lo_CONCEPTOS("21").Total Then '*** 13/06/2014
                        lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total '*** 13/06/2014
                        lo_CONCEPTOS("PGR1").Total += (lo_CONCEPTOS("21").Total - lo_TOPE_EXENTO)
                        lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total '*** 13/06/2014
                        lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                    Else
                        lo_CONCEPTOS("EX21").Total = lo_TOPE_EXENTO '*** 13/06/2014
                        lo_CONCEPTOS("21").Exento = lo_TOPE_EXENTO
                        lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                    End If
                End If

            Else
                ' Company "003" with category "C" always goes to the anniversary calculation,
                ' whatever TipoPrimaVacacional holds; other "003" categories get nothing computed
                ' on this path.
                If lo_TRABAJADOR.ClaveCompania.Trim = "003" And lo_TRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lo_TRABAJADOR, lo_PERIODO, lo_CONCEPTOS, lo_CONCEPTOSANUALES)
                End If

                ' For the remaining companies the global parameter picks the method: "P"
                ' proportional, "A" anniversary, "C" captured; any other value leaves concept "21"
                ' untouched.
                If lo_TRABAJADOR.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lo_TRABAJADOR, lo_PERIODO, lo_CONCEPTOS, lo_CONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lo_TRABAJADOR, lo_PERIODO, lo_CONCEPTOS, lo_CONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(lo_TRABAJADOR, lo_PERIODO, lo_CONCEPTOS, lo_CONCEPTOSANUALES)
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the premium as a percentage of concepts "20" and "20A", so those two must already
    ''' hold their totals when this runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO
            Dim lo_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lo_TOPE_EXENTO As Double = GetSalarioMinimo_(lo_TRABAJADOR, lo_PERIODO) * 15
            Dim lo_EXENTO As Double
            Dim lo_CONCEPTO As CLS_CONCEPTO

            ' Captured input is checked in the order Cap1 (days at the daily wage), Cap2 (fixed
            ' amount), Cap3 (percentage applied to "20" plus "20A").
            If lo_CONCEPTOS("21").Capturado = True Then

                If (lo_CONCEPTOS("21").Cap1 <> 0) Then
                    lo_CONCEPTOS("21").Total = lo_CONCEPTOS("21").Cap1 * lo_TRABAJADOR.SueldoDiario * (lo_TRABAJADOR.f_pvaca / 100)

                ElseIf (lo_CONCEPTOS("21").Cap2 <> 0) Then
                    lo_CONCEPTOS("21").Total = (lo_CONCEPTOS("21").Cap2)

                ElseIf (lo_CONCEPTOS("21").Cap3 <> 0) Then
                    ' Example: "20" at 3000, "20A" at 0 and Cap3 of 25 give 750.
                    lo_CONCEPTOS("21").Total = (lo_CONCEPTOS("20").Total + lo_CONCEPTOS("20A").Total) * (lo_CONCEPTOS("21").Cap3 / 100)
                Else
                    lo_CONCEPTOS("21").Total = 0
                End If


            Else
                ' Without capture the worker's own premium percentage is applied to the same base,
                ' and the day counts of "20" and "20A" are copied into Cap1 for display.
                lo_CONCEPTOS("21").Total = (lo_CONCEPTOS("20").Total + lo_CONCEPTOS("20A").Total) * (lo_TRABAJADOR.f_pvaca / 100)
                ' Cap1 here holds the summed days, not an amount.
                lo_CONCEPTOS("21").Cap1 = lo_CONCEPTOS("20").Cap1 + lo_CONCEPTOS("20A").Cap1
            End If

            ' With an annual collection, the exemption still available is the limit minus the EX21
            ' already accumulated this year, except in the first period of the year, which starts
            ' from the full limit.
            If Not lo_CONCEPTOSANUALES Is Nothing Then

                lo_CONCEPTO = lo_CONCEPTOSANUALES("EX21")
                If lo_PERIODO.IsAnioInicio = True Then
                    lo_EXENTO = lo_TOPE_EXENTO
                Else
                    ' Equality is tested on the text forms of the two numbers; a match means the
                    ' yearly limit is used up.
                    If lo_TOPE_EXENTO.ToString = lo_CONCEPTO.AcumuladoAnual.ToString Then
                        lo_EXENTO = 0
                    Else
                        ' Example: limit 1500 and accumulated 1000 leave 500 available.
                        lo_EXENTO = lo_TOPE_EXENTO - lo_CONCEPTO.AcumuladoAnual
                    End If
                End If

                ' An accumulated figure above the limit would give a negative remainder, so it is
                ' floored at zero.
                If lo_EXENTO < 0 Then
                    lo_EXENTO = 0
                End If

                ' With 500 available and a total of 750, the else branch applies: EX21 and Exento
                ' become 500, PGR1 grows by 250 and Gravado is 250.
                If lo_EXENTO > lo_CONCEPTOS("21").Total Then
                    lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total
                    lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                Else
                    If lo_EXENTO > 0 Then
                        lo_CONCEPTOS("EX21").Total = lo_EXENTO
                        lo_CONCEPTO = lo_CONCEPTOS("PGR1")
                        lo_CONCEPTO.Total += (lo_CONCEPTOS("21").Total - lo_EXENTO)
                        lo_CONCEPTOS("21").Exento = lo_EXENTO
                        lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                    Else
                        ' When nothing of the limit remains, a token 0.01 is recorded as exempt
                        ' instead of zero and the rest of the total is taxable.
                        lo_CONCEPTOS("EX21").Total = 0.01
                        lo_CONCEPTOS("21").Exento = 0.01
                        lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Without annual data only the single-period limit applies; a positive total under
                ' it is wholly exempt.
                If lo_TOPE_EXENTO > lo_CONCEPTOS("21").Total And lo_CONCEPTOS("21").Total > 0 Then '*** 13/06/2014
                    lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total '*** 13/06/2014
                    lo_CONCEPTO = lo_CONCEPTOS("PGR1")
                    lo_CONCEPTO.Total += (lo_CONCEPTOS("21").Total - lo_TOPE_EXENTO)
                    lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total '*** 13/06/2014
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                Else
                    ' Otherwise the exemption is set to the full limit and Gravado is whatever the
                    ' total exceeds it by.
                    lo_CONCEPTOS("EX21").Total = lo_TOPE_EXENTO '*** 13/06/2014
                    lo_CONCEPTOS("21").Exento = lo_TOPE_EXENTO
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                End If
            End If

            ' EXEN is a running sum shared with other concepts, so this adds rather than assigns;
            ' running the routine twice in one calculation counts the exemption twice.
            lo_CONCEPTO = lo_CONCEPTOS("EXEN")
            lo_CONCEPTO.Total += lo_CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium once a year when the worker's hire-date anniversary falls inside the
    ''' payment window chosen by Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_PRIMA_VACACION_PAGADA As Boolean = False
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO
            Dim lo_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lo_DIAS_VACACIONES As Integer = 0
            Dim lo_TOTAL_DIAS As Integer = 0
            Dim lo_F_VAC, lo_F_PAGO_V, lo_FECHA_ANIVER, lo_FECHAFIN_PER As Date
            Dim lo_CADENA2 As String
            Dim lo_PORC_PRIMA_VACACION As Integer = 0
            Dim lo_TOPE_EXENTO As Double
            Dim lo_EXENTO As Double
            Dim lo_CONCEPTO As CLS_CONCEPTO

            ' Company "003" with category "S" is redirected to the proportional calculation and
            ' none of the anniversary logic below runs.
            If lo_TRABAJADOR.ClaveCompania.Trim = "003" And lo_TRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lo_TRABAJADOR, lo_PERIODO, lo_CONCEPTOS, lo_CONCEPTOSANUALES)
            Else
                lo_TOPE_EXENTO = GetSalarioMinimo_(lo_TRABAJADOR, lo_PERIODO) * 15

                ' FechaIngreso equal to Nothing is the default Date value; in that case FechaAlta
                ' is used as the start date.
                lo_F_VAC = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A hire date of the 29th of February is moved back one day in a non-leap period
                ' so that the anniversary text below forms a valid date.
                If lo_PERIODO.IsBisiesto = False And lo_F_VAC.Day.ToString = "29" And lo_F_VAC.Month.ToString = "2" Then
                    lo_F_VAC = lo_F_VAC.AddDays(-1)
                End If

                ' This year's anniversary is built as day/month/fiscal-year text and converted
                ' with CDate in the checks below.
                lo_CADENA2 = lo_F_VAC.Day.ToString & "/" & lo_F_VAC.Month.ToString & "/" & lo_PERIODO.Ejercicio.ToString.Trim
                ' "PA": the window is the period itself and payment is always allowed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    lo_FECHA_ANIVER = lo_PERIODO.FechaInicial
                    lo_FECHAFIN_PER = lo_PERIODO.FechaFinal
                    lo_PRIMA_VACACION_PAGADA = True
                End If

                ' "IM" and "FM": the window is the whole accumulation month, from day 1 to
                ' Dias_Mes of MesAcumula; "IM" pays only in the period flagged as month start,
                ' "FM" only in the one flagged as month end.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    lo_FECHA_ANIVER = CDate("1" & "/" & lo_PERIODO.MesAcumula & "/" & lo_PERIODO.Ejercicio)
                    lo_FECHAFIN_PER = CDate(lo_PERIODO.Dias_Mes & "/" & lo_PERIODO.MesAcumula & "/" & lo_PERIODO.Ejercicio)

                    If lo_PERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        lo_PRIMA_VACACION_PAGADA = True
                    End If
                    If lo_PERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        lo_PRIMA_VACACION_PAGADA = True
                    End If

                End If

                lo_DIAS_VACACIONES = mTRABAJADOR.f_vaca
                ' Assigning f_pvaca to an Integer rounds any fractional percentage.
                lo_PORC_PRIMA_VACACION = mTRABAJADOR.f_pvaca
                ' Payment needs the flag set, a start date before the window and the anniversary
                ' inside the window, e.g. a window from day 1 to day 31 of month 3 and a hire on
                ' day 10 of month 3 of an earlier year qualifies; any other frequency value leaves
                ' the flag False and nothing is computed.
                If lo_PRIMA_VACACION_PAGADA = True And lo_F_VAC < lo_FECHA_ANIVER And lo_FECHA_ANIVER <= CDate(lo_CADENA2) And lo_FECHAFIN_PER >= CDate(lo_CADENA2) Then

                    Dim anos As Double
                    anos = DateDiff(DateInterval.Day, lo_F_VAC, lo_PERIODO.FechaInicial.AddMonths(-2)) / 365
                    anos = Decimal.Truncate(anos)
                    anos = anos + 1
                    ' Example: 12 vacation days, daily wage 500 and 25 percent give 1500.
                    lo_CONCEPTOS("21").Total = lo_DIAS_VACACIONES * (mTRABAJADOR.SueldoDiario) * (lo_PORC_PRIMA_VACACION / 100)
                    lo_CONCEPTOS("21").Cap1 = lo_DIAS_VACACIONES

                    If lo_TRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company "009" the annual premium is turned into a daily share, e.g.
                        ' 1500 / 365 ≈ 4.11.
                        lo_CONCEPTOS("21").Cap3 = lo_CONCEPTOS("21").Total / 365

                        ' *** Calculo de los días para el pago proporcional de prima vacacional a partir del 16/01/2014 ***
                        Dim lo_ANIV As Date = New Date(lo_PERIODO.Ejercicio, lo_F_VAC.Month, lo_F_VAC.Day)
                        ' Days from a fixed start date to this year's anniversary, capped at 365;
                        ' combining with And and the Boolean turns True into -1 (all bits set,
                        ' count unchanged) and False into 0, so a period ending before the
                        ' anniversary yields zero days.
                        Dim lo_DIAS_PP As Integer = Min(365, DateDiff(DateInterval.Day, New Date(2014, 1, 16), lo_ANIV, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) And lo_PERIODO.FechaFinal >= lo_ANIV
                        ' Example: daily share 4.11 times 200 days gives about 821.92.
                        lo_CONCEPTOS("21").Total = lo_CONCEPTOS("21").Cap3 * lo_DIAS_PP
                    End If

                    ' The split into exempt and taxable follows the same remaining-yearly-limit
                    ' rule as the proportional method, with a 0.01 token when nothing remains;
                    ' here no excess is added to PGR1.
                    If Not lo_CONCEPTOSANUALES Is Nothing Then

                        lo_CONCEPTO = lo_CONCEPTOSANUALES("EX21")
                        If lo_PERIODO.IsAnioInicio = True Then
                            lo_EXENTO = lo_TOPE_EXENTO
                        Else
                            If (lo_TOPE_EXENTO.ToString.Trim = lo_CONCEPTO.AcumuladoAnual.ToString.Trim) Then
                                lo_EXENTO = 0
                            Else
                                lo_EXENTO = lo_TOPE_EXENTO - lo_CONCEPTO.AcumuladoAnual
                            End If
                        End If

                        If lo_EXENTO < 0 Then
                            lo_EXENTO = 0
                        End If

                        If lo_EXENTO > lo_CONCEPTOS("21").Total Then
                            lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total
                            lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total
                            lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                        Else
                            If lo_EXENTO > 0 Then
                                lo_CONCEPTOS("EX21").Total = lo_EXENTO
                                lo_CONCEPTOS("21").Exento = lo_EXENTO
                                lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                            ElseIf lo_EXENTO = 0 Then
                                lo_CONCEPTOS("EX21").Total = 0.01
                                lo_CONCEPTOS("21").Exento = 0.01
                                lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                            End If
                        End If

                    Else

                        ' Without annual data, a premium above the limit is capped, e.g. 2000
                        ' against 1500 gives Exento 1500 and adds 500 to PGR1.
                        If lo_CONCEPTOS("21").Total > lo_TOPE_EXENTO Then '*** 13/06/2014
                            lo_CONCEPTOS("EX21").Total = lo_TOPE_EXENTO '*** 13/06/2014
                            lo_CONCEPTO = lo_CONCEPTOS("PGR1")
                            lo_CONCEPTO.Total += (lo_CONCEPTOS("21").Total - lo_TOPE_EXENTO)
                            lo_CONCEPTOS("21").Exento = lo_TOPE_EXENTO '*** 13/06/2014
                            lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                        Else
                            lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total '*** 13/06/2014
                            lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total '*** 13/06/2014
                            lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                        End If

                    End If
                End If


                ' This addition runs even when no premium was paid this period, so EXEN receives
                ' whatever EX21 already holds.
                lo_CONCEPTO = lo_CONCEPTOS("EXEN")
                lo_CONCEPTO.Total += lo_CONCEPTOS("EX21").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices concept "21" from captured values only; an uncaptured concept keeps the Total it
    ''' already had before the exemption split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO
            Dim lo_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lo_TOPE_EXENTO As Double = GetSalarioMinimo_(lo_TRABAJADOR, lo_PERIODO) * 15
            Dim lo_EXENTO As Double
            Dim lo_CONCEPTO As CLS_CONCEPTO


            If lo_CONCEPTOS("21").Capturado = True Then
                ' Cap1 is a day count; Cap2 is overwritten with the worker's premium percentage so
                ' the stored pct matches the one used, e.g. 10 days × 400 × 25 / 100 = 1000.
                If (lo_CONCEPTOS("21").Cap1 <> 0) Then
                    lo_CONCEPTOS("21").Cap2 = lo_TRABAJADOR.f_pvaca
                    lo_CONCEPTOS("21").Total = lo_CONCEPTOS("21").Cap1 * lo_TRABAJADOR.SueldoDiario * (lo_CONCEPTOS("21").Cap2 / 100)
                Else
                    ' Without days, Cap3 is taken as a finished amount.
                    lo_CONCEPTOS("21").Total = lo_CONCEPTOS("21").Cap3
                End If
            End If

            If Not lo_CONCEPTOSANUALES Is Nothing Then

                lo_CONCEPTO = lo_CONCEPTOSANUALES("EX21")
                If lo_PERIODO.IsAnioInicio = True Then
                    lo_EXENTO = lo_TOPE_EXENTO
                Else
                    ' Unlike the other variants there is no text comparison; the remainder is
                    ' simply the limit minus the annual accumulated EX21.
                    lo_EXENTO = lo_TOPE_EXENTO - lo_CONCEPTO.AcumuladoAnual
                End If

                If lo_EXENTO < 0 Then
                    lo_EXENTO = 0
                End If

                If lo_EXENTO > lo_CONCEPTOS("21").Total Then
                    lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total
                    lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                Else
                    ' When the remainder is at most the total, including zero, EX21 gets the
                    ' remainder and everything above it goes to PGR1, e.g. remainder 300 and total
                    ' 1000 add 700.
                    lo_CONCEPTOS("EX21").Total = lo_EXENTO
                    lo_CONCEPTO = lo_CONCEPTOS("PGR1")
                    lo_CONCEPTO.Total += (lo_CONCEPTOS("21").Total - lo_EXENTO)
                    lo_CONCEPTOS("21").Exento = lo_EXENTO
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                End If


            Else

                If lo_TOPE_EXENTO > lo_CONCEPTOS("21").Total And lo_CONCEPTOS("21").Total > 0 Then '*** 13/06/2014
                    lo_CONCEPTOS("EX21").Total = lo_CONCEPTOS("21").Total '*** 13/06/2014
                    lo_CONCEPTO = lo_CONCEPTOS("PGR1")
                    lo_CONCEPTO.Total += (lo_CONCEPTOS("21").Total - lo_TOPE_EXENTO)
                    lo_CONCEPTOS("21").Exento = lo_CONCEPTOS("21").Total '*** 13/06/2014
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                Else
                    lo_CONCEPTOS("EX21").Total = lo_TOPE_EXENTO '*** 13/06/2014
                    lo_CONCEPTOS("21").Exento = lo_TOPE_EXENTO
                    lo_CONCEPTOS("21").Gravado = lo_CONCEPTOS("21").Total - lo_CONCEPTOS("21").Exento
                End If

            End If

            lo_CONCEPTO = lo_CONCEPTOS("EXEN")
            lo_CONCEPTO.Total += lo_CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium: a captured Cap1 becomes the amount, the whole amount is added
    ''' to PGR1 and none of it is exempt.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lo_CONCEPTOS("21A").Capturado = True Then
                lo_CONCEPTOS("21A").Total = lo_CONCEPTOS("21A").Cap1
            End If

            ' When not captured, the existing Total is still added to PGR1.
            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("21A").Total
            lo_CONCEPTOS("21A").Exento = 0
            lo_CONCEPTOS("21A").Gravado = lo_CONCEPTOS("21A").Total - lo_CONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award: the first non-zero of Cap1, Cap2 and Cap3 becomes the amount; if all
    ''' three are zero the previous Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (lo_CONCEPTOS("22").Cap1 <> 0) Then
                lo_CONCEPTOS("22").Total = lo_CONCEPTOS("22").Cap1
            ElseIf (lo_CONCEPTOS("22").Cap2 <> 0) Then
                lo_CONCEPTOS("22").Total = lo_CONCEPTOS("22").Cap2
            ElseIf (lo_CONCEPTOS("22").Cap3 <> 0) Then
                lo_CONCEPTOS("22").Total = lo_CONCEPTOS("22").Cap3
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("22").Total
            lo_CONCEPTOS("22").Exento = 0
            ' The award is fully taxable, so Gravado equals Total.
            lo_CONCEPTOS("22").Gravado = lo_CONCEPTOS("22").Total - lo_CONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the gratification amount, added in full to PGR1 with no exemption.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lo_CONCEPTOS("23").Capturado = True Then
                lo_CONCEPTOS("23").Total = lo_CONCEPTOS("23").Cap1
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("23").Total
            lo_CONCEPTOS("23").Exento = 0
            lo_CONCEPTOS("23").Gravado = lo_CONCEPTOS("23").Total - lo_CONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores the excess-payment discount as a negative amount, e.g. Cap1 of 200 gives -200; unlike
    ''' the earnings concepts it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lo_CONCEPTOS("24").Capturado = True Then
                lo_CONCEPTOS("24").Total = lo_CONCEPTOS("24").Cap1 * -1
            End If

            lo_CONCEPTOS("24").Exento = 0
            lo_CONCEPTOS("24").Gravado = lo_CONCEPTOS("24").Total - lo_CONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept "22" and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (lo_CONCEPTOS("25").Cap1 <> 0) Then
                lo_CONCEPTOS("25").Total = lo_CONCEPTOS("25").Cap1
            ElseIf (lo_CONCEPTOS("25").Cap2 <> 0) Then
                lo_CONCEPTOS("25").Total = lo_CONCEPTOS("25").Cap2
            ElseIf (lo_CONCEPTOS("25").Cap3 <> 0) Then
                lo_CONCEPTOS("25").Total = lo_CONCEPTOS("25").Cap3
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("25").Total
            lo_CONCEPTOS("25").Exento = 0
            lo_CONCEPTOS("25").Gravado = lo_CONCEPTOS("25").Total - lo_CONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured monthly rent allowance by a net count of days taken from other concepts.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO
            Dim lo_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Days in the calendar month of the period's start date, used as the default divisor.
            Dim I_N_DIAS_DEL_MES As Integer = Date.DaysInMonth(Year(lo_PERIODO.FechaInicial), Month(lo_PERIODO.FechaInicial))
            ' The summed totals of "DVIG", "DVAC", "SEPD" and "DPEND" are the starting day count.
            Dim lo_DIAS_DESCUENTO As Double = lo_CONCEPTOS("DVIG").Total + lo_CONCEPTOS("DVAC").Total + _
                                              lo_CONCEPTOS("SEPD").Total + lo_CONCEPTOS("DPEND").Total

            ' The whole sum of "DIASF", "DIASP" and "DIASS" is subtracted, since -= applies to the
            ' full right-hand expression.
            lo_DIAS_DESCUENTO -= lo_CONCEPTOS("DIASF").Total + lo_CONCEPTOS("DIASP").Total + lo_CONCEPTOS("DIASS").Total

            If lo_CONCEPTOS("27").Capturado = True Then
                ' The daily rate divisor is 30 for company "008", 15 for category "C" and
                ' otherwise the month's length; e.g. Cap1 3000 over a 31-day month for 10 days
                ' gives about 967.74.
                If lo_TRABAJADOR.ClaveCompania.Trim = "008" Then '*** 22/10/2014
                    ' Division and multiplication evaluate left to right, so this is (Cap1 / 30) ×
                    ' days.
                    lo_CONCEPTOS("27").Total = lo_CONCEPTOS("27").Cap1 / 30 * lo_DIAS_DESCUENTO
                ElseIf lo_TRABAJADOR.CategoriaFactor.Trim = "C" Then
                    lo_CONCEPTOS("27").Total = lo_CONCEPTOS("27").Cap1 / 15 * lo_DIAS_DESCUENTO
                Else
                    lo_CONCEPTOS("27").Total = lo_CONCEPTOS("27").Cap1 / I_N_DIAS_DEL_MES * lo_DIAS_DESCUENTO
                End If
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("27").Total
            lo_CONCEPTOS("27").Exento = 0
            lo_CONCEPTOS("27").Gravado = lo_CONCEPTOS("27").Total - lo_CONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the fuel allowance; when not captured the previous Total is kept and
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lo_CONCEPTOS("27B").Capturado = True Then
                lo_CONCEPTOS("27B").Total = lo_CONCEPTOS("27B").Cap1
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("27B").Total
            lo_CONCEPTOS("27B").Exento = 0
            lo_CONCEPTOS("27B").Gravado = lo_CONCEPTOS("27B").Total - lo_CONCEPTOS("27B").Exento

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Transport allowance works like the fuel allowance except that Total is reset first.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lo_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lo_PERIODO As CLS_PERIODO = mPERIODO

            ' Resetting to zero makes an uncaptured allowance contribute nothing to PGR1 rather
            ' than a leftover value.
            lo_CONCEPTOS("27D").Total = 0
            If lo_CONCEPTOS("27D").Capturado = True Then
                lo_CONCEPTOS("27D").Total = lo_CONCEPTOS("27D").Cap1
            End If

            lo_CONCEPTOS("PGR1").Total += lo_CONCEPTOS("27D").Total
            lo_CONCEPTOS("27D").Exento = 0
            lo_CONCEPTOS("27D").Gravado = lo_CONCEPTOS("27D").Total - lo_CONCEPTOS("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function
#End Region

End Class
