' Computes the amount of each payroll or settlement concept for one worker in one period, and
' splits it into Exento and Gravado on the concept objects of the collection passed in. Most
' methods start from captured values Cap1, Cap2 and Cap3 when the concept is marked Capturado.
' Otherwise they derive the amount from worker, period or settlement data. Exempt caps come from
' GetSalarioMinimo_ times a multiple, sometimes reduced by an annual accumulated amount. Several
' methods add into accumulator concepts EXEN, PGR1, PGR2 and PGR3 with +=, so each call for the
' same collection adds again. Errors are caught and shown in a MessageBox, which can leave
' concepts partly updated.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

#Region "AYUDA PRIMA VACACIONAL ANIVERSARIO"
    ''' <summary>
    ''' Pays the anniversary vacation premium only when the worker's anniversary falls inside the
    ''' window chosen by gPARAMS02.Frecuencia_PrimaVac. The amount is vacation days × SueldoDiario ×
    ''' premium percent. It then splits the amount into an exempt part, capped at 15 minimum wages
    ''' less what EX21 has accumulated this year, and a taxable remainder. EX21's total is added to
    ''' EXEN whether or not the premium was paid.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim aplicacomp As Boolean = False
        Dim fec_fin_2mes_anterior As Date
        Dim pelem As Date


        Try


            Dim x_conc As CLS_COLLECTION_CONCEPTOS
            Dim c_sueldo_minimo As Double


            x_conc = mCONCEPTOS
            ' Exempt ceiling is 15 daily minimum wages, e.g. a minimum of 200 gives 3000.
            c_sueldo_minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            Dim fecha_ingreso As Date

            ' A FechaIngreso equal to the default date falls back to FechaAlta. IIf evaluates all
            ' three arguments, so both CDate conversions run either way.
            fecha_ingreso = IIf(CDate(mTRABAJADOR.FechaIngreso) = CDate(Nothing), CDate(mTRABAJADOR.FechaAlta), CDate(mTRABAJADOR.FechaIngreso))

            ' A 29 February hire date becomes 28 February in a non-leap period year, so the
            ' anniversary string built next still parses as a real date.
            If mPERIODO.IsBisiesto = False And fecha_ingreso.Day.ToString = "29" And fecha_ingreso.Month.ToString = "2" Then
                fecha_ingreso = fecha_ingreso.AddDays(-1)
            End If


            Dim fecha_p_a As String

            ' Anniversary in the period's year as day/month/year text. It is parsed with CDate in
            ' the window test below.
            fecha_p_a = fecha_ingreso.Day.ToString() + "/" + fecha_ingreso.Month.ToString() + "/" + mPERIODO.Ejercicio.ToString.Trim


            ' "PA" uses the period's own start and end as the window and is always eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                fec_fin_2mes_anterior = mPERIODO.FechaInicial
                pelem = mPERIODO.FechaFinal
                aplicacomp = True
            End If
            ' "IM"/"FM" use the whole MesAcumula month, from day 1 to Dias_Mes. They are eligible
            ' only in the month's first period (IM) or last period (FM). If no mode matches,
            ' aplicacomp stays False and nothing is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                fec_fin_2mes_anterior = CDate("1" & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                pelem = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    aplicacomp = True
                End If
                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    aplicacomp = True
                End If
            End If

            Dim tot_dias_vac As Integer = 0
            Dim tot_porc_prima As Integer = 0
            Dim antiguedad As Double
            Dim rows() As DataRow
            ' Worker-level defaults for days and percent, replaced below when a matching
            ' integration row exists.
            tot_dias_vac = mTRABAJADOR.f_vaca

            tot_porc_prima = mTRABAJADOR.f_pvaca

            ' All four must hold: the mode is eligible, the hire date is before the window start,
            ' and the anniversary is between window start and end inclusive. Example: hired
            ' 10/3/2020 with a PA period of 8/3/2024–14/3/2024 gives anniversary 10/3/2024, inside
            ' the window, so the premium applies.
            If aplicacomp And fecha_ingreso < fec_fin_2mes_anterior And fec_fin_2mes_anterior <= CDate(fecha_p_a) And pelem >= CDate(fecha_p_a) Then

                ' Years of service count up to two months before the period start, divided by 365,
                ' truncated, plus one. Example: 1461 days gives 4.0027, then 4, then 5, the
                ' service year being completed.
                antiguedad = (DateDiff(DateInterval.Day, fecha_ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                antiguedad = Convert.ToDouble(Decimal.Truncate(antiguedad))
                antiguedad = antiguedad + 1

                ' Looks up the row for this worker type and service year. Single quotes in the
                ' type are doubled for the filter, and antiguedad is compared as text, e.g. '5'.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                If rows.Length > 0 Then
                    tot_dias_vac = rows(0)("dias_vacaciones")
                    tot_porc_prima = rows(0)("porcentaje_prima")
                End If

                ' Example: 12 days × 300 daily wage × 25/100 = 900.
                x_conc("21").Total = tot_dias_vac * mTRABAJADOR.SueldoDiario * (tot_porc_prima / 100)
                Dim p_exe As Double


                ' With annual data, the remaining exemption is the ceiling less EX21's annual
                ' accumulation, except in the year's first period, where the full ceiling applies.
                If Not (mCONCEPTOSANUALES Is Nothing) Then
                    Dim val As CLS_CONCEPTO
                    val = mCONCEPTOSANUALES("EX21")
                    If mPERIODO.IsAnioInicio Then
                        p_exe = c_sueldo_minimo
                    Else
                        ' Equality is tested on the string forms, so only an exact textual match
                        ' gives zero remaining.
                        If c_sueldo_minimo.ToString.Trim = val.AcumuladoAnual.ToString.Trim Then
                            p_exe = 0
                        Else
                            p_exe = c_sueldo_minimo - val.AcumuladoAnual
                        End If
                    End If

                    If p_exe < 0 Then p_exe = 0

                    ' Three cases. Remaining 3000 against a total of 900 exempts all 900.
                    ' Remaining 500 exempts 500 and taxes 400. Nothing remaining still records
                    ' 0.01 as exempt.
                    If p_exe > x_conc("21").Total Then
                        x_conc("EX21").Total = x_conc("21").Total
                        x_conc("21").Exento = x_conc("21").Total
                        x_conc("21").Gravado = x_conc("21").Total - x_conc("21").Exento

                    ElseIf p_exe > 0 Then
                        x_conc("EX21").Total = p_exe
                        x_conc("21").Exento = p_exe
                        x_conc("21").Gravado = x_conc("21").Total - x_conc("21").Exento

                    ElseIf p_exe = 0 Then
                        x_conc("EX21").Total = 0.01
                        x_conc("21").Exento = 0.01
                        x_conc("21").Gravado = x_conc("21").Total - x_conc("21").Exento

                    End If
                Else
                    ' Without annual data the full 15-minimum-wage ceiling is applied against the
                    ' total.
                    If c_sueldo_minimo > x_conc("21").Total Then
                        x_conc("EX21").Total = x_conc("21").Total
                        x_conc("21").Exento = x_conc("21").Total
                        x_conc("21").Gravado = x_conc("21").Total - x_conc("21").Exento
                    Else
                        x_conc("EX21").Total = c_sueldo_minimo
                        x_conc("21").Exento = c_sueldo_minimo
                        x_conc("21").Gravado = x_conc("21").Total - x_conc("21").Exento
                    End If
                End If
            End If

            ' Runs even when the premium was not paid, so whatever EX21 currently holds is added
            ' to EXEN.
            x_conc("EXEN").Total += x_conc("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA PRIMA VACACIONAL CAPTURADA "
    ''' <summary>
    ''' Captured vacation premium. With both Cap1 (days) and Cap2 (percent) set, it computes days ×
    ''' SueldoDiario × percent. Otherwise a nonzero Cap3 is the amount. If neither holds, or the
    ''' concept is not captured, Total keeps its prior value. The whole amount is taxable and is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim x_conc As CLS_COLLECTION_CONCEPTOS
            Dim trab As CLS_TRABAJADORc

            Dim periodo As CLS_PERIODO

            x_conc = mCONCEPTOS
            trab = mTRABAJADOR
            periodo = mPERIODO

            If x_conc("21A").Capturado Then

                If x_conc("21A").Cap1 <> 0 AndAlso x_conc("21A").Cap2 <> 0 Then

                    x_conc("21A").Total = x_conc("21A").Cap1 * trab.SueldoDiario * (x_conc("21A").Cap2 / 100)

                ElseIf x_conc("21A").Cap3 <> 0 Then
                    x_conc("21A").Total = x_conc("21A").Cap3
                End If
            End If


            ' Adds to PGR1 even when the concept was not captured, using the existing Total.
            x_conc("PGR1").Total += x_conc("21A").Total
            x_conc("21A").Exento = 0
            x_conc("21A").Gravado = x_conc("21A").Total - x_conc("21A").Exento


        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA TRANSPORTE "
    ''' <summary>
    ''' Transport aid takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, or zero when all
    ''' are zero. It is only recalculated when captured. Otherwise Total is left as is. The result
    ''' is wholly taxable.
    ''' </summary>
    Public Function p_22_AyudaTransporte(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc_m As CLS_CONCEPTO
        Try


            x_conc_m = mCONCEPTOS("22")


            If x_conc_m.Capturado Then

                If x_conc_m.Cap1 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap1
                ElseIf x_conc_m.Cap2 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap2
                ElseIf x_conc_m.Cap3 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap3
                Else
                    x_conc_m.Total = 0
                End If

            End If

            x_conc_m.Exento = 0
            x_conc_m.Gravado = x_conc_m.Total - x_conc_m.Exento

        Catch ex As Exception
            MessageBox.Show("p_22_AyudaTransporte : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA COMISIONES"
    ''' <summary>
    ''' Commissions follow the same first-nonzero-capture rule as transport aid, and are fully
    ''' taxable.
    ''' </summary>
    Public Function p_23_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc_m As CLS_CONCEPTO

        Try


            x_conc_m = mCONCEPTOS("23")

            If x_conc_m.Capturado Then

                If x_conc_m.Cap1 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap1
                ElseIf x_conc_m.Cap2 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap2
                ElseIf x_conc_m.Cap3 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap3
                Else
                    x_conc_m.Total = 0
                End If
            End If

            x_conc_m.Exento = 0
            x_conc_m.Gravado = x_conc_m.Total - x_conc_m.Exento

        Catch ex As Exception
            MessageBox.Show("p_23_Comisiones : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA RENTA"
    ''' <summary>
    ''' Rent aid follows the same first-nonzero-capture rule, and is fully taxable.
    ''' </summary>
    Public Function p_24_AyudaRenta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc_m As CLS_CONCEPTO

        Try

            x_conc_m = mCONCEPTOS("24")

            If x_conc_m.Capturado Then

                If x_conc_m.Cap1 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap1
                ElseIf x_conc_m.Cap2 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap2
                ElseIf x_conc_m.Cap3 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap3
                Else
                    x_conc_m.Total = 0
                End If
            End If

            x_conc_m.Exento = 0
            x_conc_m.Gravado = x_conc_m.Total - x_conc_m.Exento

        Catch ex As Exception
            MessageBox.Show("p_24_AyudaRenta : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA INCENTIVO"
    ''' <summary>
    ''' Incentive follows the same first-nonzero-capture rule, and is fully taxable.
    ''' </summary>
    Public Function p_26_Inscentivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc_m As CLS_CONCEPTO

        Try

            x_conc_m = mCONCEPTOS("26")

            If x_conc_m.Capturado Then
                If x_conc_m.Cap1 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap1
                ElseIf x_conc_m.Cap2 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap2
                ElseIf x_conc_m.Cap3 <> 0 Then
                    x_conc_m.Total = x_conc_m.Cap3
                Else
                    x_conc_m.Total = 0
                End If
            End If

            x_conc_m.Exento = 0
            x_conc_m.Gravado = x_conc_m.Total - x_conc_m.Exento


        Catch ex As Exception
            MessageBox.Show("p_26_Inscentivo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULA DE AGUINALDO"
    ''' <summary>
    ''' Year-end bonus. Cap1 is days multiplied by SueldoDiario. When captured, a nonzero Cap2 is
    ''' taken as an amount if Cap1 is zero. Exemption is 30 minimum wages less EX30's annual
    ''' accumulation. Any excess over it is added to PGR2.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado Then

                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim p_exe As Double

            p_exe = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)

            p_exe -= mANUALES("EX30").AcumuladoAnual

            ' A negative remaining exemption, when the year's exemption is already used up, is
            ' floored at zero.
            p_exe = IIf(p_exe < 0, 0, p_exe)

            ' Zero remaining is recorded as 0.01, so EX30 and Exento are never exactly zero here.
            If p_exe = 0 Then
                p_exe = 0.01
            End If
            ' Example: minimum 200 gives a ceiling of 6000. After 1000 accumulated, 5000 remains.
            ' A total of 7000 exempts 5000, and 2000 is taxable and added to PGR2. In the else
            ' branch the difference is zero, so PGR2 is unchanged.
            If mCONCEPTOS("30").Total > p_exe Then
                mCONCEPTOS("EX30").Total = p_exe
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = p_exe
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "AGUINALDO PROPORCIONAL"
    ''' <summary>
    ''' Proportional year-end bonus for a leaving worker. When captured, Cap1 or Cap2 is taken
    ''' directly as the amount. Otherwise it counts days from the later of 1 January of the leaving
    ''' year and the hire date, through FechaBaja inclusive, less absences. It scales
    ''' PrestacionAguinaldo by days/365, then applies the same 30-minimum-wage exemption as
    ''' p_30_Aguinaldo without the 0.01 floor.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc As CLS_COLLECTION_CONCEPTOS
        Dim trab As CLS_TRABAJADOR
        Dim periodo As CLS_PERIODO
        Dim f_ingreso As Date
        Dim d_aguinaldo As Double
        Dim dt_aus As DataTable
        Dim dt_rows() As DataRow
        Dim str_q As String
        Dim n_diasaus As Integer
        Dim n_diastrab As Integer

        Dim p_exe As Double
        Dim dia_aguinaldo As Integer


        Try

            x_conc = mCONCEPTOS
            trab = mTRABAJADOR
            periodo = mPERIODO

            If x_conc("30").Capturado Then

                If x_conc("30").Cap1 <> 0 Then
                    x_conc("30").Total = x_conc("30").Cap1
                ElseIf x_conc("30").Cap2 <> 0 Then
                    x_conc("30").Total = x_conc("30").Cap2
                Else
                    x_conc("30").Total = 0
                End If
            Else

                ' The window starts on 1 January of the leaving year.
                f_ingreso = New Date(trab.FechaBaja.Year, 1, 1)


                ' A hire date later in that year moves the window start to the hire date.
                If trab.FechaIngreso >= f_ingreso Then
                    f_ingreso = trab.FechaIngreso
                End If

                dt_aus = trab.GetAusentismos()

                ' With no absence table, n_diasaus stays 0 and no days are deducted.
                If Not dt_aus Is Nothing Then
                    ' DataTable.Select needs #MM/dd/yyyy# date literals. Each absence row of type
                    ' F, P, X or S within the window counts as one day.
                    str_q = "(fecha_ausentismo>=#" & Format(f_ingreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(trab.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    dt_rows = dt_aus.Select(str_q)
                    n_diasaus = dt_rows.Length
                End If

                ' Example: window 1/1 to 31/3 in a non-leap year gives DateDiff 89. Less 4
                ' absences gives 85, and +1 for the inclusive end gives 86.
                n_diastrab = DateDiff(DateInterval.Day, f_ingreso, trab.FechaBaja)

                n_diastrab -= n_diasaus

                ' A leaving date before the window start gives zero days.
                If trab.FechaBaja >= f_ingreso Then
                    n_diastrab += 1
                Else
                    n_diastrab = 0
                End If

                ' Daily bonus accrual, e.g. 15 days/365 = 0.0411. Over 86 days that is 3.534 days,
                ' which at 300 is about 1060.27.
                d_aguinaldo = trab.PrestacionAguinaldo / 365

                dia_aguinaldo = n_diastrab

                p_exe = (d_aguinaldo * dia_aguinaldo * trab.SueldoDiario)

                ' Cap1 keeps the proportional days and Total the money amount.
                x_conc("30").Cap1 = (d_aguinaldo * dia_aguinaldo)
                x_conc("30").Total = p_exe

            End If


            p_exe = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)

            p_exe -= mANUALES("EX30").AcumuladoAnual

            ' Unlike p_30_Aguinaldo there is no 0.01 minimum. With nothing remaining, the whole
            ' total is taxable.
            p_exe = IIf(p_exe < 0, 0, p_exe)


            If x_conc("30").Total > p_exe Then
                x_conc("EX30").Total = p_exe
                x_conc("PGR2").Total = x_conc("PGR2").Total + (x_conc("30").Total - x_conc("EX30").Total)
                x_conc("30").Exento = p_exe
                x_conc("30").Gravado = x_conc("30").Total - x_conc("30").Exento
            Else
                x_conc("EX30").Total = x_conc("30").Total
                x_conc("PGR2").Total = x_conc("PGR2").Total + (x_conc("30").Total - x_conc("EX30").Total)
                x_conc("30").Exento = x_conc("30").Total
                x_conc("30").Gravado = x_conc("30").Total - x_conc("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
#End Region


#Region "PTU POR PAGAR"
    ''' <summary>
    ''' Profit-sharing payment. When captured, the first nonzero of Cap1, Cap2 and Cap3 is the
    ''' amount. Exemption is a flat 15 minimum wages, with no annual accumulation deducted. The
    ''' excess is added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc As CLS_COLLECTION_CONCEPTOS
        Dim trab As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim p_exe As Double

        Try

            trab = mTRABAJADOR
            periodo = mPERIODO
            x_conc = mCONCEPTOS

            If x_conc("31").Capturado Then

                If x_conc("31").Cap1 <> 0 Then
                    x_conc("31").Total = x_conc("31").Cap1
                ElseIf x_conc("31").Cap2 <> 0 Then
                    x_conc("31").Total = x_conc("31").Cap2
                ElseIf x_conc("31").Cap3 <> 0 Then
                    x_conc("31").Total = x_conc("31").Cap3
                Else
                    x_conc("31").Total = 0
                End If
            End If

            p_exe = (GetSalarioMinimo_(trab, periodo) * 15)

            ' Example: minimum 200 gives a 3000 ceiling. A payment of 5000 exempts 3000 and adds
            ' 2000 to PGR3.
            If x_conc("31").Total > p_exe Then
                x_conc("EX31").Total = p_exe
                x_conc("PGR3").Total = x_conc("PGR3").Total + (x_conc("31").Total - x_conc("EX31").Total)
                x_conc("31").Exento = p_exe
                x_conc("31").Gravado = x_conc("31").Total - x_conc("31").Exento
            Else
                x_conc("EX31").Total = x_conc("31").Total
                x_conc("PGR3").Total = x_conc("PGR3").Total + (x_conc("31").Total - x_conc("EX31").Total)
                x_conc("31").Exento = x_conc("31").Total
                x_conc("31").Gravado = x_conc("31").Total - x_conc("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "COMPENSACION PTU"
    ''' <summary>
    ''' Profit-sharing compensation ignores Capturado. The first nonzero of Cap1, Cap2 and Cap3
    ''' becomes Total. When all are zero, Total keeps its prior value. The amount is fully taxable
    ''' and is added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc As CLS_COLLECTION_CONCEPTOS

        Try

            x_conc = mCONCEPTOS
            ''''GRAVADO TOTAL RENTA
            If x_conc("31A").Cap1 <> 0 Then
                x_conc("31A").Total = x_conc("31A").Cap1
            ElseIf x_conc("31A").Cap2 <> 0 Then
                x_conc("31A").Total = x_conc("31A").Cap2
            ElseIf x_conc("31A").Cap3 <> 0 Then
                x_conc("31A").Total = x_conc("31A").Cap3
            End If
            x_conc("PGR1").Total += x_conc("31A").Total

            x_conc("31A").Exento = 0
            x_conc("31A").Gravado = x_conc("31A").Total - x_conc("31A").Exento


        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GARANTIZADO DE PTU"
    ''' <summary>
    ''' Guaranteed profit sharing uses the same ungated first-nonzero rule, is fully taxable, and is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim x_conc As CLS_COLLECTION_CONCEPTOS
        Try


            x_conc = mCONCEPTOS
            ''''GRAVADO TOTAL RENTA
            If x_conc("31B").Cap1 <> 0 Then
                x_conc("31B").Total = x_conc("31B").Cap1
            ElseIf x_conc("31B").Cap2 <> 0 Then
                x_conc("31B").Total = x_conc("31B").Cap2
            ElseIf x_conc("31B").Cap3 <> 0 Then
                x_conc("31B").Total = x_conc("31B").Cap3
            End If
            x_conc("PGR1").Total += x_conc("31B").Total

            x_conc("31B").Exento = 0
            x_conc("31B").Gravado = x_conc("31B").Total - x_conc("31B").Exento

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIFICACION DE RETIRO"
    ''' <summary>
    ''' Retirement gratuity. When captured, Cap1 is days × SueldoDiario, and Cap2 or Cap3 are
    ''' amounts. Otherwise it comes from the settlement, checked in order: an indemnity amount, then
    ''' months, then days. Cap1 holds the equivalent days in each case. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim x_conc As CLS_CONCEPTO
        Dim s_m As Double
        Try
            x_conc = mCONCEPTOS("32")
            s_m = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If x_conc.Capturado Then

                If x_conc.Cap1 <> 0 Then
                    x_conc.Total = x_conc.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf x_conc.Cap2 <> 0 Then
                    x_conc.Total = x_conc.Cap2
                ElseIf x_conc.Cap3 <> 0 Then
                    x_conc.Total = x_conc.Cap3
                Else
                    x_conc.Total = 0
                End If

            Else

                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 is back-computed as days, e.g. 9000 / 300 = 30 days.
                    x_conc.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    x_conc.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Each month counts as 30 days, e.g. 3 months gives 90 days × 300 = 27000.
                    x_conc.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    x_conc.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    x_conc.Cap1 = (mFINIQUITO.IndeminizacionDias)
                    x_conc.Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "INDEMNIZACION DE RETIRO"

    ''' <summary>
    ''' Retirement indemnity. When captured it follows the same Cap1/Cap2/Cap3 rule as the gratuity.
    ''' Otherwise it derives days from seniority, and Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim x_conc As CLS_CONCEPTO
        Dim s_m As Double
        Try
            x_conc = mCONCEPTOS("32A")
            s_m = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If x_conc.Capturado Then

                If x_conc.Cap1 <> 0 Then
                    x_conc.Total = x_conc.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf x_conc.Cap2 <> 0 Then
                    x_conc.Total = x_conc.Cap2
                ElseIf x_conc.Cap3 <> 0 Then
                    x_conc.Total = x_conc.Cap3
                Else
                    x_conc.Total = 0
                End If

            Else


                ' AntiguedadDias / 365 × (Antiguedad × 365) reduces to AntiguedadDias ×
                ' Antiguedad. Example: 20 days per year × 5 years gives 100 days, which at 300
                ' makes 30000.
                mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function


#End Region

End Class
