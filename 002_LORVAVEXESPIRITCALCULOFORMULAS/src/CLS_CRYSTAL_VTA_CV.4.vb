' Computes payroll concepts for vacation pay, proportional vacation accrual, the vacation premium
' and several captured perceptions, writing Total, Exento and Gravado onto entries of the shared
' concept collection looked up by key. Each method reads what was captured on its concept
' (Capturado, Cap1 to Cap3) plus worker and period data, and most then add their Total into the
' "PGR1" entry, so each should run once per calculation. The premium methods split the premium
' into an exempt part, capped at 15 daily UMA or minimum wages and tracked in "EX21", and a
' taxable rest. Order matters: the proportional premium reads the totals of "20" and "20A", and
' p_20A marks "21" as captured, which steers p_21_PRIMA_VACACIONAL_ into its captured branch.
' Errors are shown in a message box and not rethrown, so values written before the failing step
' stay in place.
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fills concept 20. With capture, a nonzero Cap1 is a count of days paid at the daily salary
    ''' and is also copied into DVAC.Cap1, while a zero Cap1 takes Cap2 as a fixed amount. Example:
    ''' Cap1 6 and SueldoDiario 500 give Total 3000 and DVAC.Cap1 6. Without capture, DVAC's Total
    ''' supplies the days.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If _CLS_CONCEPTOS.Item("20").Capturado = True Then
                If _CLS_CONCEPTOS.Item("20").Cap1 <> 0 Then
                    _CLS_CONCEPTOS.Item("20").Total = _CLS_CONCEPTOS.Item("20").Cap1 * _CLS_TRABAJADOR.SueldoDiario
                    _CLS_CONCEPTOS.Item("DVAC").Cap1 = _CLS_CONCEPTOS.Item("20").Cap1
                Else
                    _CLS_CONCEPTOS.Item("20").Total = _CLS_CONCEPTOS.Item("20").Cap2
                End If
            Else
                ' A zero or negative DVAC total leaves 20's Total as it already was, and that
                ' value is still added to PGR1 below.
                If _CLS_CONCEPTOS.Item("DVAC").Total > 0.0 Then
                    _CLS_CONCEPTOS.Item("20").Total = _CLS_TRABAJADOR.SueldoDiario * _CLS_CONCEPTOS.Item("DVAC").Total
                    ' Records the day count in Cap1 as the captured branch does, so later readers
                    ' of 20.Cap1, such as the proportional premium, see the days.
                    _CLS_CONCEPTOS.Item("20").Cap1 = _CLS_CONCEPTOS.Item("DVAC").Total
                End If
            End If

            ' Added on every path, so a second call in the same calculation would add the amount
            ' to PGR1 twice.
            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("20").Total

            ' Concept 20 is entirely taxable: Exento is forced to zero and Gravado equals Total.
            _CLS_CONCEPTOS.Item("20").Exento = 0.0
            _CLS_CONCEPTOS.Item("20").Gravado = _CLS_CONCEPTOS.Item("20").Total - _CLS_CONCEPTOS.Item("20").Exento
        Catch ex As Exception
            ' The exception is only reported, so concepts changed before the failure keep their
            ' new values.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 20 A	VACACION PROPORCION DE MES  #############################################################################################################################################
    '####VACACION PROPORCION DE MES    #############################################################################################################################################
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Accrues vacation pay for the days of this payroll. Vacation days are looked up by worker
        ' type and seniority, turned into a daily fraction (days / 365), and multiplied by the
        ' days counted (DNOM + DPEND, plus one possible extra day) and the daily salary. Example:
        ' 12 vacation days give 0.032877; with DNOM 15, DPEND 0, one extra day and salary 500 the
        ' total is 16 × 0.032877 × 500 ≈ 263.01.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_PERIODO As CLS_PERIODO = mPERIODO

            Dim _Dias_Mes_T As Integer
            ' Days in the month of the period's start date, used only to detect a 31-day month
            ' below.
            _Dias_Mes_T = DateTime.DaysInMonth(Year(_CLS_PERIODO.FechaInicial), Month(_CLS_PERIODO.FechaInicial))


            Dim dias_vaca As Integer
            dias_vaca = 0
            ' The extra day is granted only when all five tests hold: a 31-day month, a period
            ' category beginning with "Q", the period that closes the month, a worker type
            ' beginning with "C" and the PagoConfianza parameter set.
            If _Dias_Mes_T = 31 And Mid(_CLS_PERIODO.Categoria, 1, 1) = "Q" And _CLS_PERIODO.IsMesFin = True And Mid(_CLS_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_vaca = 1


            Dim anio_acumulado As Integer
            ' DateDiff by year counts calendar-year boundaries crossed, not full years elapsed. A
            ' hire in December with a period ending the next January gives 1, so seniority becomes
            ' 2.
            anio_acumulado = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim drTipoImporte() As DataRow
            ' Filters the integration table by worker type, with single quotes doubled for the
            ' filter syntax, and by seniority compared as text. Only the first matching row is
            ' used below.
            drTipoImporte = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anio_acumulado & "'")
            Dim DiasVacaciones As Integer
            Dim Porcentaje As Double
            Dim ValorDiario As Double
            DiasVacaciones = 0
            Porcentaje = 0.0
            ValorDiario = 0.0
            ' With no matching row, the days, percentage and daily value stay zero, so 20A's Total
            ' and 21's Cap1 both become zero.
            If drTipoImporte.Length > 0 Then
                DiasVacaciones = CInt(drTipoImporte(0).Item("dias_vacaciones"))
                Porcentaje = CDbl(drTipoImporte(0).Item("porcentaje_prima"))
                ValorDiario = (DiasVacaciones / 365)
            End If

            ' Hands the daily fraction to concept 21 and marks it captured. If
            ' p_21_PRIMA_VACACIONAL_ runs afterwards, it takes its captured branch with this
            ' nonzero Cap1 and computes Cap1 × SueldoDiario × f_pvaca / 100.
            _CLS_CONCEPTOS.Item("21").Cap1 = ValorDiario
            _CLS_CONCEPTOS.Item("21").Capturado = True


            _CLS_CONCEPTOS("20A").Cap1 = ValorDiario
            ' Cap1 keeps the daily fraction, not a day count; the proportional premium later adds
            ' it to 20's Cap1.
            _CLS_CONCEPTOS("20A").Total = ValorDiario * (_CLS_CONCEPTOS.Item("DNOM").Total + _CLS_CONCEPTOS.Item("DPEND").Total + dias_vaca) * _CLS_TRABAJADOR.SueldoDiario
            _CLS_CONCEPTOS.Item("20A").Exento = 0.0
            ' 20A is fully taxable, and this method does not add its Total to PGR1.
            _CLS_CONCEPTOS.Item("20A").Gravado = _CLS_CONCEPTOS.Item("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 21	PRIMA VACACIONAL  #####################################################################################################################################
    '## PRIMA VACACIONAL               #####################################################################################################################################
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Entry point for the vacation premium. When 21 is captured, it computes the total here
        ' from Cap1 (days) or Cap2 (amount) and splits the exempt part. Otherwise it hands the
        ' whole work to the proportional, anniversary or captured variant chosen by
        ' gPARAMS02.TipoPrimaVacacional; any other value leaves concept 21 as it is. Unlike the
        ' three variants, this captured path does not add EX21 to EXEN or the excess to PGR1.
        Try
            ' Yearly exemption limit of 15 days of UMA or of the minimum wage, chosen per concept.
            ' Example: a daily value of 100 gives 1500.
            Dim _SAL_LIMITE_3 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mCONCEPTOS.Item("21").Capturado = True Then
                '   Conceptos Extras o No considerados
                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Example: Cap1 12, SueldoDiario 500 and f_pvaca 25 give 12 × 500 × 0.25 =
                    ' 1500.
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                Else
                    If mCONCEPTOS.Item("21").Cap2 <> 0 Then
                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                    Else
                        mCONCEPTOS.Item("21").Total = 0.0
                    End If
                End If
                '######################################
                '## MODULO PARA EXENTAR UMAS
                mCONCEPTOS.Item("EX21").Total = 0.0
                ' The split runs only for a positive total. With zero or less, EX21 keeps the zero
                ' set above, and Exento and Gravado keep their earlier values.
                If mCONCEPTOS.Item("21").Total > 0.0 Then
                    ' With yearly data, the room left is the limit minus the EX21 already
                    ' accumulated this year. In the first period of the year the whole limit is
                    ' available.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim concepto_anual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim vPrima_Vacacional As Double
                        If mPERIODO.IsAnioInicio = True Then
                            vPrima_Vacacional = _SAL_LIMITE_3
                        Else
                            ' When the limit and the accumulated amount print as the same text, no
                            ' room is left. Otherwise the difference is used, and if it is
                            ' negative it is clamped to zero next.
                            If _SAL_LIMITE_3.ToString = concepto_anual.AcumuladoAnual.ToString Then
                                vPrima_Vacacional = 0.0
                            Else
                                vPrima_Vacacional = _SAL_LIMITE_3 - concepto_anual.AcumuladoAnual
                            End If
                        End If
                        If vPrima_Vacacional < 0.0 Then vPrima_Vacacional = 0.0
                        ' If the room exceeds the total, the whole total is exempt. Example: room
                        ' 1500 and total 1200 give Exento 1200 and Gravado 0.
                        If vPrima_Vacacional > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0.0 Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf vPrima_Vacacional > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total < 0.0 Then
                            mCONCEPTOS.Item("EX21").Total = 0.0
                            mCONCEPTOS.Item("21").Exento = 0.0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                        Else
                            ' The room is no larger than the total, so only the room is exempt.
                            ' Example: room 300 and total 1200 give Exento 300 and Gravado 900.
                            If vPrima_Vacacional > 0.0 Then
                                mCONCEPTOS.Item("EX21").Total = vPrima_Vacacional
                                mCONCEPTOS.Item("21").Exento = vPrima_Vacacional
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = 0.0
                                mCONCEPTOS.Item("21").Exento = 0.0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                    End If
                Else
                    ' Without yearly data the limit applies to this payment alone. Example: total
                    ' 2000 and limit 1500 give Exento 1500 and Gravado 500.
                    If mCONCEPTOS.Item("21").Total > _SAL_LIMITE_3 And mCONCEPTOS.Item("21").Total > 0.0 Then
                        mCONCEPTOS.Item("EX21").Total = _SAL_LIMITE_3
                        mCONCEPTOS.Item("21").Exento = _SAL_LIMITE_3
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    Else
                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else ' NO  no es captura manual
                ' The yearly collection is passed on as received and may be Nothing; each variant
                ' handles that case itself.
                Select Case gPARAMS02.TipoPrimaVacacional
                    Case "P"  'PROPORCIONAL
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Case "A"  'ANIVERSARIO
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Case "C"  'CAPTURADA
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium as a percentage of this period's vacation pay: (20.Total + 20A.Total) × f_pvaca /
    ''' 100. Both of those concepts must already be computed in this run. Captured input takes
    ''' precedence in this order: Cap1 as days at the daily salary, then Cap2 as an amount, then
    ''' Cap3 as a percentage of the same vacation pay. The exempt part then follows the yearly room
    ''' or the per-payment limit, and EX21 is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_PERIODO As CLS_PERIODO = mPERIODO
            Dim _CLS_CONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim _SAL_LIMITE_3 As Double = IIf(_CLS_CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If _CLS_CONCEPTOS.Item("21").Capturado = True Then
                '   Conceptos Extras o No considerados
                If _CLS_CONCEPTOS.Item("21").Cap1 <> 0 Then
                    _CLS_CONCEPTOS.Item("21").Total = _CLS_CONCEPTOS.Item("21").Cap1 * _CLS_TRABAJADOR.SueldoDiario * (_CLS_TRABAJADOR.f_pvaca / 100)
                Else
                    If _CLS_CONCEPTOS.Item("21").Cap2 <> 0 Then
                        _CLS_CONCEPTOS.Item("21").Total = _CLS_CONCEPTOS.Item("21").Cap2
                    Else
                        If _CLS_CONCEPTOS.Item("21").Cap3 <> 0 Then
                            ' Example: 20.Total 3000, 20A.Total 263 and Cap3 25 give 3263 × 0.25 =
                            ' 815.75.
                            _CLS_CONCEPTOS.Item("21").Total = (_CLS_CONCEPTOS.Item("20").Total + _CLS_CONCEPTOS.Item("20A").Total) * (_CLS_CONCEPTOS.Item("21").Cap3 / 100)
                        Else
                            _CLS_CONCEPTOS.Item("21").Total = 0.0
                        End If
                    End If
                End If
            Else ' NO  no es captura manual
                ' Same base as the Cap3 case, but using the worker's own percentage. Example: 3263
                ' with f_pvaca 25 gives 815.75.
                _CLS_CONCEPTOS.Item("21").Total = (_CLS_CONCEPTOS.Item("20").Total + _CLS_CONCEPTOS.Item("20A").Total) * (_CLS_TRABAJADOR.f_pvaca / 100)
                ' Cap1 records the sum of the Cap1 values of 20 and 20A.
                _CLS_CONCEPTOS.Item("21").Cap1 = _CLS_CONCEPTOS.Item("20").Cap1 + _CLS_CONCEPTOS.Item("20A").Cap1
            End If

            ' Same room logic as the dispatcher, but without a positive-total guard. A total of
            ' zero with room left takes the first branch and exempts zero.
            If _CLS_CONCEPTOS_ANUALES IsNot Nothing Then
                Dim concepto_anual As CLS_CONCEPTO = _CLS_CONCEPTOS_ANUALES.Item("EX21")
                Dim vPrima_Vacacional As Double
                If _CLS_PERIODO.IsAnioInicio = True Then
                    vPrima_Vacacional = _SAL_LIMITE_3
                Else
                    If _SAL_LIMITE_3.ToString = concepto_anual.AcumuladoAnual.ToString Then
                        vPrima_Vacacional = 0.0
                    Else
                        vPrima_Vacacional = _SAL_LIMITE_3 - concepto_anual.AcumuladoAnual
                    End If
                End If
                If vPrima_Vacacional < 0.0 Then vPrima_Vacacional = 0.0
                ' Example: room 1500 and total 815.75 make all 815.75 exempt.
                If vPrima_Vacacional > _CLS_CONCEPTOS.Item("21").Total Then
                    _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                Else
                    If vPrima_Vacacional > 0.0 Then
                        _CLS_CONCEPTOS.Item("EX21").Total = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Exento = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    Else
                        _CLS_CONCEPTOS.Item("EX21").Total = 0.0
                        _CLS_CONCEPTOS.Item("21").Exento = 0.0
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without yearly data the limit caps this payment. Only in this path is the excess
                ' over the limit also added to PGR1. Example: total 2000 and limit 1500 add 500 to
                ' PGR1.
                If _SAL_LIMITE_3 > _CLS_CONCEPTOS.Item("21").Total Then
                    _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                Else
                    _CLS_CONCEPTOS.Item("EX21").Total = _SAL_LIMITE_3
                    _CLS_CONCEPTOS("PGR1").Total += (_CLS_CONCEPTOS.Item("21").Total - _SAL_LIMITE_3)
                    _CLS_CONCEPTOS.Item("21").Exento = _SAL_LIMITE_3
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                End If
            End If
            ' EXEN accumulates the exempt premium on every path of this method.
            _CLS_CONCEPTOS("EXEN").Total += _CLS_CONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the full yearly premium once, in the window that holds the worker's hire anniversary
    ''' for the exercise year. Frequency "PA" uses the period itself. "IM" and "FM" use the whole
    ''' accumulation month, paid in its first or last period. Any other frequency leaves OK false,
    ''' so nothing is paid. When no payment is due, concept 21 is left alone, but the final addition
    ''' to EXEN still adds whatever EX21 already holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '## ANIVERSARIO  LA DEFINE 1 SOLA VEZ

            Dim OK As Boolean
            Dim Dia_vacas As Integer
            Dim pvaca As Integer
            Dim drTipoImporte() As DataRow
            Dim anio_acumulado As Double
            Dim concepto_anual As CLS_CONCEPTO
            Dim vPrima_Vacacional As Double
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_PERIODO As CLS_PERIODO = mPERIODO
            Dim _CLS_CONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Despite its name, str holds a date: the anniversary in the exercise year.
            Dim str As Date
            Dim dFechaInicio As Date
            Dim dFechaFin As Date
            ' Same 15-day UMA or minimum-wage limit as the other premium methods.
            Dim _SAL_LIMITE_3 As Double = IIf(_CLS_CONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dia_vacas = 0
            pvaca = 0

            OK = False
            ' A FechaIngreso equal to the default Date value counts as unset, and FechaAlta is
            ' used instead.
            Dim dFechaIngresoTrabajador As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
            ' A 29 February hire date becomes 28 February in a non-leap period year, so that the
            ' anniversary below forms a valid date.
            If mPERIODO.IsBisiesto = False And CStr(dFechaIngresoTrabajador.Day.ToString) = "29" And CStr(dFechaIngresoTrabajador.Month.ToString) = "2" Then dFechaIngresoTrabajador = dFechaIngresoTrabajador.AddDays(-1)
            ' The anniversary and the month bounds below are built as dates from their parts, so
            ' they do not depend on the culture's date order.
            str = New Date(mPERIODO.Ejercicio, dFechaIngresoTrabajador.Month, dFechaIngresoTrabajador.Day)
            ' For "PA" the window is exactly the current period, and it is always eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                dFechaInicio = mPERIODO.FechaInicial
                dFechaFin = mPERIODO.FechaFinal
                OK = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' Whole-month window. "IM" pays in the month's first period and "FM" in its last.
                dFechaInicio = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                ' Dias_Mes is used as the month's last day; a value past the month's length makes
                ' the Date constructor throw, which the Catch reports.
                dFechaFin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then OK = True
                If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then OK = True
            End If
            ' The worker's own vacation days and premium percentage are the defaults when the
            ' seniority table has no matching row.
            Dia_vacas = mTRABAJADOR.f_vaca
            pvaca = mTRABAJADOR.f_pvaca
            ' Pays only when the frequency allows it, the worker was hired before the window
            ' starts, and the anniversary falls inside the window, ends included. Example: a
            ' window from day 1 to 15 with the anniversary on day 10 pays.
            If OK = True And dFechaIngresoTrabajador < dFechaInicio And dFechaInicio <= str And dFechaFin >= str Then
                ' Seniority is measured from hire to two months before the period start, in
                ' 365-day years, truncated, plus one. Example: 1100 days gives 3.01, truncated to
                ' 3, so 4.
                anio_acumulado = DateDiff(DateInterval.Day, dFechaIngresoTrabajador, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                anio_acumulado = CDbl(Decimal.Truncate(anio_acumulado))
                anio_acumulado = anio_acumulado + 1
                ' The whole-number Double prints without decimals, so the text seniority in the
                ' filter reads like "4".
                drTipoImporte = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anio_acumulado & "'")
                If drTipoImporte.Length > 0 Then
                    Dia_vacas = CInt(drTipoImporte(0).Item("dias_vacaciones"))
                    ' CInt rounds a fractional percentage from the table to a whole number.
                    pvaca = CInt(drTipoImporte(0).Item("porcentaje_prima"))
                End If
                ' Example: 12 days, salary 500 and 25 percent give 1500, and Cap1 stores the 12
                ' days.
                _CLS_CONCEPTOS.Item("21").Total = (Dia_vacas * _CLS_TRABAJADOR.SueldoDiario * (pvaca / 100))
                _CLS_CONCEPTOS.Item("21").Cap1 = Dia_vacas

                ' The room is clamped to zero or more, so exactly one of the three branches below
                ' always applies.
                If _CLS_CONCEPTOS_ANUALES IsNot Nothing Then
                    concepto_anual = _CLS_CONCEPTOS_ANUALES.Item("EX21")
                    If _CLS_PERIODO.IsAnioInicio = True Then
                        vPrima_Vacacional = _SAL_LIMITE_3
                    Else
                        ' Here both text forms are trimmed before comparison; equal text means no
                        ' room is left.
                        If _SAL_LIMITE_3.ToString.Trim = concepto_anual.AcumuladoAnual.ToString.Trim Then
                            vPrima_Vacacional = 0.0
                        Else
                            vPrima_Vacacional = _SAL_LIMITE_3 - concepto_anual.AcumuladoAnual
                        End If
                    End If
                    If vPrima_Vacacional < 0.0 Then vPrima_Vacacional = 0.0
                    If vPrima_Vacacional > _CLS_CONCEPTOS.Item("21").Total Then
                        _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                        _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    ElseIf vPrima_Vacacional > 0.0 Then
                        _CLS_CONCEPTOS.Item("EX21").Total = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Exento = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    ElseIf vPrima_Vacacional = 0.0 Then
                        _CLS_CONCEPTOS.Item("EX21").Total = 0.0
                        _CLS_CONCEPTOS.Item("21").Exento = 0.0
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    End If
                Else
                    ' Without yearly data the excess over the limit goes to PGR1, as in the
                    ' proportional method.
                    If _CLS_CONCEPTOS.Item("21").Total > _SAL_LIMITE_3 And _CLS_CONCEPTOS.Item("21").Total > 0.0 Then
                        _CLS_CONCEPTOS.Item("EX21").Total = _SAL_LIMITE_3
                        _CLS_CONCEPTOS("PGR1").Total += (_CLS_CONCEPTOS.Item("21").Total - _SAL_LIMITE_3)
                        _CLS_CONCEPTOS.Item("21").Exento = _SAL_LIMITE_3
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    Else
                        _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                        _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' Runs whether or not the anniversary test passed.
            _CLS_CONCEPTOS("EXEN").Total += _CLS_CONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses only captured values. With capture, a nonzero Cap1 is days at the daily salary and the
    ''' worker's percentage, and a zero Cap1 takes Cap3 as the amount. Without capture, 21's
    ''' existing Total is kept and still split. The exempt part follows the yearly room or the
    ''' per-payment limit, and EX21 is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_PERIODO As CLS_PERIODO = mPERIODO
            Dim _CLS_CONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim _SAL_LIMITE_3 As Double = IIf(_CLS_CONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If _CLS_CONCEPTOS.Item("21").Capturado = True Then
                '   Conceptos Extras o No considerados
                If _CLS_CONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Overwrites any captured Cap2 with the worker's percentage before Cap2 is
                    ' used as the rate.
                    _CLS_CONCEPTOS.Item("21").Cap2 = _CLS_TRABAJADOR.f_pvaca
                    _CLS_CONCEPTOS.Item("21").Total = _CLS_CONCEPTOS.Item("21").Cap1 * _CLS_TRABAJADOR.SueldoDiario * (_CLS_CONCEPTOS.Item("21").Cap2 / 100)
                Else
                    ' Cap3, not Cap2, is the fixed-amount field in this variant.
                    _CLS_CONCEPTOS.Item("21").Total = _CLS_CONCEPTOS.Item("21").Cap3
                End If
            End If
            ' The room is the plain difference between the limit and the accumulated amount, with
            ' no text comparison as in the other variants.
            If _CLS_CONCEPTOS_ANUALES IsNot Nothing Then
                Dim concepto_anual As CLS_CONCEPTO = _CLS_CONCEPTOS_ANUALES.Item("EX21")
                Dim vPrima_Vacacional As Double
                If _CLS_PERIODO.IsAnioInicio = True Then
                    vPrima_Vacacional = _SAL_LIMITE_3
                Else
                    vPrima_Vacacional = _SAL_LIMITE_3 - concepto_anual.AcumuladoAnual
                End If
                If vPrima_Vacacional < 0.0 Then vPrima_Vacacional = 0.0
                If vPrima_Vacacional > _CLS_CONCEPTOS.Item("21").Total Then
                    _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                Else
                    If vPrima_Vacacional > 0.0 Then
                        _CLS_CONCEPTOS.Item("EX21").Total = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Exento = vPrima_Vacacional
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    Else
                        _CLS_CONCEPTOS.Item("EX21").Total = 0.0
                        _CLS_CONCEPTOS.Item("21").Exento = 0.0
                        _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Per-payment cap without yearly data. Example: total 1800 and limit 1500 give
                ' Exento 1500 and add 300 to PGR1.
                If _SAL_LIMITE_3 > _CLS_CONCEPTOS.Item("21").Total Then
                    _CLS_CONCEPTOS.Item("EX21").Total = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Exento = _CLS_CONCEPTOS.Item("21").Total
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                Else
                    _CLS_CONCEPTOS.Item("EX21").Total = _SAL_LIMITE_3
                    _CLS_CONCEPTOS("PGR1").Total += (_CLS_CONCEPTOS.Item("21").Total - _SAL_LIMITE_3)
                    _CLS_CONCEPTOS.Item("21").Exento = _SAL_LIMITE_3
                    _CLS_CONCEPTOS.Item("21").Gravado = _CLS_CONCEPTOS.Item("21").Total - _CLS_CONCEPTOS.Item("21").Exento
                End If
            End If
            ' Adds the exempt part to EXEN in both paths.
            _CLS_CONCEPTOS("EXEN").Total += _CLS_CONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 21A   VACACION ANTICIPADA 2DA QUINCENA #####################################################################################################################################
    '## VACACION ANTICIPADA 2DA QUINCENA               #####################################################################################################################################
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Cap1 becomes the amount. Otherwise the existing Total is kept. In both
        ' cases it is added to PGR1 and is fully taxable.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If _CLS_CONCEPTOS.Item("21A").Capturado = True Then _CLS_CONCEPTOS.Item("21A").Total = _CLS_CONCEPTOS.Item("21A").Cap1

            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("21A").Total

            _CLS_CONCEPTOS.Item("21A").Exento = 0.0
            _CLS_CONCEPTOS.Item("21A").Gravado = _CLS_CONCEPTOS.Item("21A").Total - _CLS_CONCEPTOS.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 22	PREMIO POR PRODUCTIVIDAD #############################################################################################################################################
    '## PREMIO POR PRODUCTIVIDAD       #####################################################################################################################################
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, without checking
        ' Capturado. If all three are zero, the existing Total is kept and still added to PGR1.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If _CLS_CONCEPTOS.Item("22").Cap1 <> 0 Then
                _CLS_CONCEPTOS.Item("22").Total = _CLS_CONCEPTOS.Item("22").Cap1
            ElseIf _CLS_CONCEPTOS.Item("22").Cap2 <> 0 Then
                _CLS_CONCEPTOS.Item("22").Total = _CLS_CONCEPTOS.Item("22").Cap2
            ElseIf _CLS_CONCEPTOS.Item("22").Cap3 <> 0 Then
                _CLS_CONCEPTOS.Item("22").Total = _CLS_CONCEPTOS.Item("22").Cap3
            End If

            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("22").Total

            _CLS_CONCEPTOS.Item("22").Exento = 0.0
            _CLS_CONCEPTOS.Item("22").Gravado = _CLS_CONCEPTOS.Item("22").Total - _CLS_CONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 23	GRATIFICACION 10 MAYO  #############################################################################################################################################
    '## GRATIFICACION 10 MAYO                  #################################################################################################################################
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Cap1 becomes the amount. It is added to PGR1 and is fully taxable.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If _CLS_CONCEPTOS.Item("23").Capturado = True Then _CLS_CONCEPTOS.Item("23").Total = _CLS_CONCEPTOS.Item("23").Cap1

            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("23").Total

            _CLS_CONCEPTOS.Item("23").Exento = 0.0
            _CLS_CONCEPTOS.Item("23").Gravado = _CLS_CONCEPTOS.Item("23").Total - _CLS_CONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    '########################################################################################################################################################
    '## 24	DESCUENTO PAGO EN EXCESO				###############################################################################################################
    '## DESCUENTO PAGO EN EXCESO                               #################################################################################################################################
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 becomes a negative total, for example Cap1 200 gives -200, and Gravado
        ' is the same negative amount. This concept is not added to PGR1.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If _CLS_CONCEPTOS.Item("24").Capturado = True Then _CLS_CONCEPTOS.Item("24").Total = _CLS_CONCEPTOS.Item("24").Cap1 * -1.0

            _CLS_CONCEPTOS.Item("24").Exento = 0.0
            _CLS_CONCEPTOS.Item("24").Gravado = _CLS_CONCEPTOS.Item("24").Total - _CLS_CONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 25	INCENTIVO  #############################################################################################################################################
    '## INCENTIVO                                               #################################################################################################################################
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as concept 22: the first nonzero captured field sets the amount, which is
        ' added to PGR1 and is fully taxable.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If _CLS_CONCEPTOS.Item("25").Cap1 <> 0 Then
                _CLS_CONCEPTOS.Item("25").Total = _CLS_CONCEPTOS.Item("25").Cap1
            ElseIf _CLS_CONCEPTOS.Item("25").Cap2 <> 0 Then
                _CLS_CONCEPTOS.Item("25").Total = _CLS_CONCEPTOS.Item("25").Cap2
            ElseIf _CLS_CONCEPTOS.Item("25").Cap3 <> 0 Then
                _CLS_CONCEPTOS.Item("25").Total = _CLS_CONCEPTOS.Item("25").Cap3
            End If

            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("25").Total

            _CLS_CONCEPTOS.Item("25").Exento = 0.0
            _CLS_CONCEPTOS.Item("25").Gravado = _CLS_CONCEPTOS.Item("25").Total - _CLS_CONCEPTOS.Item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    '##############################################################################################################################################################
    '## 27	AYUDA RENTA.  #############################################################################################################################################
    '## AYUDA RENTA.                            #################################################################################################################################
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prorates a captured monthly amount by the days to pay. Company "008" divides Cap1 by 30,
        ' a CategoriaFactor of "C" divides it by 15, and any other worker divides it by the days
        ' in the period's starting month. If the concept is not captured, its existing Total is
        ' kept and still added to PGR1.
        Try
            Dim _CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _CLS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CLS_PERIODO As CLS_PERIODO = mPERIODO
            Dim _Dias_Mes_T As Integer = DateTime.DaysInMonth(Year(_CLS_PERIODO.FechaInicial), Month(_CLS_PERIODO.FechaInicial))
            Dim DIAS_A_PAGAR As Double
            ' Days to pay are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS. Example: 15
            ' counted days with 2 deducted give 13.
            DIAS_A_PAGAR = _CLS_CONCEPTOS("DVIG").Total + _CLS_CONCEPTOS("DVAC").Total + _CLS_CONCEPTOS("SEPD").Total + _CLS_CONCEPTOS("DPEND").Total
            DIAS_A_PAGAR = DIAS_A_PAGAR - (_CLS_CONCEPTOS("DIASF").Total + _CLS_CONCEPTOS("DIASP").Total + _CLS_CONCEPTOS("DIASS").Total)
            If _CLS_CONCEPTOS.Item("27").Capturado = True Then
                If _CLS_TRABAJADOR.ClaveCompania.Trim = "008" Then
                    _CLS_CONCEPTOS.Item("27").Total = _CLS_CONCEPTOS.Item("27").Cap1 / 30 * DIAS_A_PAGAR
                Else
                    If _CLS_TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Example: Cap1 1500 over a base of 15 with 13 days to pay gives 1300.
                        _CLS_CONCEPTOS.Item("27").Total = _CLS_CONCEPTOS.Item("27").Cap1 / 15 * DIAS_A_PAGAR
                    Else
                        ' Example: Cap1 3100 in a 31-day month with 13 days to pay gives 1300.
                        _CLS_CONCEPTOS.Item("27").Total = _CLS_CONCEPTOS.Item("27").Cap1 / _Dias_Mes_T * DIAS_A_PAGAR
                    End If
                End If
            End If
            _CLS_CONCEPTOS("PGR1").Total += _CLS_CONCEPTOS.Item("27").Total

            _CLS_CONCEPTOS.Item("27").Exento = 0.0
            _CLS_CONCEPTOS.Item("27").Gravado = _CLS_CONCEPTOS.Item("27").Total - _CLS_CONCEPTOS.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
End Class
