' Computes a set of payroll concepts for one worker and period: vacation pay, proportional
' vacation, vacation premium, and several captured bonuses, allowances and a deduction. Each
' method reads and writes entries of the shared concept collection by code, setting Total and
' splitting it so that Gravado = Total − Exento. Most methods add their Total into "PGR1", and the
' premium methods add the exempt part, held in "EX21", into "EXEN". Call order matters: p_20A
' marks "21" as captured, and the proportional premium reads the "20" and "20A" totals, so those
' methods must run before it. Every method catches its own exceptions, shows them in a message box
' and returns Nothing, so a failure can leave concepts partly updated.
Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO


    '*****************************************************************************************************************************
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '***************************************************** FORMULAS P_ *********************************************************
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '*****************************************************************************************************************************

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When "20" is captured, Cap1 is a day count paid at SueldoDiario and copied into
            ' DVAC.Cap1. When Cap1 is zero, Cap2 is taken as a fixed amount. For example, Cap1 = 6
            ' and SueldoDiario = 500 gives a Total of 3000.
            If wCONCEPTOS.Item("20").Capturado Then
                If wCONCEPTOS.Item("20").Cap1 <> 0 Then
                    wCONCEPTOS.Item("20").Total = wCONCEPTOS.Item("20").Cap1 * wTRABAJADOR.SueldoDiario
                    wCONCEPTOS.Item("DVAC").Cap1 = wCONCEPTOS.Item("20").Cap1
                Else
                    wCONCEPTOS.Item("20").Total = wCONCEPTOS.Item("20").Cap2
                End If
            Else
                ' Without a capture, the day count comes from the DVAC total. If that total is
                ' zero or negative, "20" keeps whatever Total it already held, and that value is
                ' still added to PGR1 below.
                If wCONCEPTOS.Item("DVAC").Total > 0 Then
                    wCONCEPTOS.Item("20").Total = wTRABAJADOR.SueldoDiario * wCONCEPTOS.Item("DVAC").Total
                    wCONCEPTOS.Item("20").Cap1 = wCONCEPTOS.Item("DVAC").Total
                End If
            End If
            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("20").Total
            ' Vacation pay is fully taxable here: Exento is forced to 0, so Gravado equals Total.
            wCONCEPTOS.Item("20").Exento = 0
            wCONCEPTOS.Item("20").Gravado = (wCONCEPTOS.Item("20").Total - wCONCEPTOS.Item("20").Exento)
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes a per-day vacation accrual: vacation days for the worker type and seniority,
        ' divided by 365. It then pays that fraction over the nominal days plus the pending days
        ' of the period.
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPERIODO As CLS_PERIODO = mPERIODO

            ' mDIAS_ANIO holds the number of days in the month of FechaInicial, not in the year.
            ' The value 31 is what the condition below tests.
            Dim mDIAS_ANIO As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
            Dim mBISIESTO = 0

            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with "Q", the period closes the month, the worker type starts
            ' with "C", and PagoConfianza is on.
            If mDIAS_ANIO = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin And Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mBISIESTO = 1
            End If

            ' Completed years of service plus one. Hired in December 2020 with the period
            ' ending in January 2021 gives 0 + 1 = 1.
            Dim wANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The filter compares the trimmed worker type and the seniority as text. If no row
            ' matches, the days and the percentage stay 0, so "20A" ends with a Total of 0.
            Dim row_tipos_integracion() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")
            Dim wDIAS_INTEGRACION As Integer = 0
            Dim wPORCENTAJE_PRIMA As Double = 0
            Dim wDIAS_PRIMA As Double = 0

            If row_tipos_integracion.Length > 0 Then
                wDIAS_INTEGRACION = row_tipos_integracion(0).Item("dias_vacaciones")
                wPORCENTAJE_PRIMA = row_tipos_integracion(0).Item("porcentaje_prima")
                ' Example: 12 vacation days gives 12 / 365 ≈ 0.032877 days earned per day worked.
                wDIAS_PRIMA = wDIAS_INTEGRACION / 365
            End If

            ' Writing this fraction into "21".Cap1 and setting Capturado to True means a later
            ' p_21_PRIMA_VACACIONAL_ call takes its captured branch. That branch multiplies this
            ' fraction by SueldoDiario and f_pvaca instead of dispatching on TipoPrimaVacacional.
            wCONCEPTOS.Item("21").Cap1 = wDIAS_PRIMA
            wCONCEPTOS.Item("21").Capturado = True
            wCONCEPTOS.Item("20A").Cap1 = wDIAS_PRIMA

            ' Worked example: 12/365 × (15 DNOM + 0 DPEND + 1) × 500 ≈ 263.01. DNOM and DPEND must
            ' already be computed.
            wCONCEPTOS.Item("20A").Total = wDIAS_PRIMA * (wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total + mBISIESTO) * wTRABAJADOR.SueldoDiario
            wCONCEPTOS.Item("20A").Exento = 0
            ' Unlike "20", this total is not added to "PGR1" here.
            wCONCEPTOS.Item("20A").Gravado = wCONCEPTOS.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the vacation premium ("21"). A captured value is used directly. Otherwise the
        ' calculation is delegated to the proportional, anniversary or captured variant chosen by
        ' gPARAMS02.TipoPrimaVacacional.
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exemption cap is 15 times UMA_Diario when Exento_UMA is set, otherwise 15 times
            ' SalarioMinimoDf. For example, a daily value of 100 gives a cap of 1500.
            Dim wEXENTO_21 As Double = IIf(wCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If wCONCEPTOS.Item("21").Capturado Then


                ' Cap1 is a day count: days × SueldoDiario × f_pvaca percent. For example, 6 × 500
                ' × 25/100 = 750. When Cap1 is zero, Cap2 is a fixed amount, and with both zero
                ' the premium is 0.
                If wCONCEPTOS.Item("21").Cap1 <> 0 Then
                    wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap1 * wTRABAJADOR.SueldoDiario * (wTRABAJADOR.f_pvaca / 100)
                Else
                    If wCONCEPTOS.Item("21").Cap2 <> 0 Then
                        wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap2
                    Else
                        wCONCEPTOS.Item("21").Total = 0
                    End If
                End If
                ' EX21 is reset first, so a zero premium leaves no exempt amount behind. Note that
                ' "21".Exento and Gravado are not touched in that case.
                wCONCEPTOS.Item("EX21").Total = 0

                If wCONCEPTOS.Item("21").Total <> 0 Then
                    ' When the cap exceeds the premium, the whole premium is exempt. For example,
                    ' cap 1500 and Total 750 give Exento 750 and Gravado 0. PGR1 receives Total
                    ' minus the cap, which is −750 in this example.
                    If wEXENTO_21 > wCONCEPTOS.Item("21").Total Then
                        wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("21").Total - wEXENTO_21
                        wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    Else
                        ' Otherwise the cap is exempt and the rest is taxable. For example, Total
                        ' 2000 and cap 1500 give Gravado 500.
                        wCONCEPTOS.Item("EX21").Total = wEXENTO_21
                        wCONCEPTOS.Item("21").Exento = wEXENTO_21
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' With no capture, the method dispatches on "P", "A" or "C". Any other value
                ' leaves "21" untouched. This captured path does not add EX21 into EXEN, while the
                ' three variants do.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(wTRABAJADOR, wPERIODO, wCONCEPTOS, wCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(wTRABAJADOR, wPERIODO, wCONCEPTOS, wCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(wTRABAJADOR, wPERIODO, wCONCEPTOS, wCONCEPTOSANUALES)
                End If
            End If
            '-----------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium: f_pvaca percent of the "20" plus "20A" totals, unless "21" was
        ' captured. The exempt part is limited by the annual remaining cap when annual concepts
        ' are supplied, and by the per-period cap otherwise.
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim wTOTAL As Double
            Dim wEXENTO_21 As Double = IIf(wCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' The captured rules match the dispatcher, with one addition: Cap3 is a percentage of
            ' the "20" + "20A" totals. For example, (3000 + 263.01) × 25/100 ≈ 815.75.
            If wCONCEPTOS.Item("21").Capturado Then
                If wCONCEPTOS.Item("21").Cap1 <> 0 Then
                    wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap1 * wTRABAJADOR.SueldoDiario * (wTRABAJADOR.f_pvaca / 100)
                Else
                    If wCONCEPTOS.Item("21").Cap2 <> 0 Then
                        wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap2
                    ElseIf wCONCEPTOS.Item("21").Cap3 <> 0 Then
                        wCONCEPTOS.Item("21").Total = (wCONCEPTOS.Item("20").Total + wCONCEPTOS.Item("20A").Total) * (wCONCEPTOS.Item("21").Cap3 / 100)
                    Else
                        wCONCEPTOS.Item("21").Total = 0
                    End If
                End If
            Else
                ' This reads the "20" and "20A" totals and Cap1 values, so p_20_VACACIONES_ and
                ' p_20A must have run first. Cap1 records the combined day figure used.
                wCONCEPTOS.Item("21").Total = (wCONCEPTOS.Item("20").Total + wCONCEPTOS.Item("20A").Total) * (wTRABAJADOR.f_pvaca / 100)
                wCONCEPTOS.Item("21").Cap1 = wCONCEPTOS.Item("20").Cap1 + wCONCEPTOS.Item("20A").Cap1
            End If

            ' With annual concepts, the cap is yearly. In the first period of the year the full
            ' cap is available. Later periods only get the cap minus the EX21 amount already
            ' accumulated this year.
            If Not wCONCEPTOSANUALES Is Nothing Then
                Dim wConcAnual = wCONCEPTOSANUALES.Item("EX21")

                If wPERIODO.IsAnioInicio Then
                    wTOTAL = wEXENTO_21
                Else
                    ' When the cap and the accumulated amount print as the same text, the
                    ' remainder is taken as exactly 0. Otherwise it is the difference; for
                    ' example, cap 1500 and 1200 accumulated leave 300.
                    wTOTAL = If(wEXENTO_21.ToString = wConcAnual.AcumuladoAnual.ToString, 0, wEXENTO_21 - wConcAnual.AcumuladoAnual)
                End If
                If wTOTAL < 0 Then wTOTAL = 0
                ' A remainder above the premium exempts it entirely. A positive remainder below it
                ' exempts only the remainder. A remainder of zero leaves everything taxable.
                If wTOTAL > wCONCEPTOS.Item("21").Total Then
                    wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                Else
                    If wTOTAL > 0 Then
                        wCONCEPTOS.Item("EX21").Total = wTOTAL
                        wCONCEPTOS.Item("21").Exento = wTOTAL
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    Else
                        wCONCEPTOS.Item("EX21").Total = 0
                        wCONCEPTOS.Item("21").Exento = 0
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without annual data, the per-period cap from the dispatcher applies. A negative
                ' Total falls to the else branch, where Exento is set to the full cap.
                If wEXENTO_21 > wCONCEPTOS.Item("21").Total And wCONCEPTOS.Item("21").Total >= 0 Then
                    wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("21").Total - wEXENTO_21
                    wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                Else
                    wCONCEPTOS.Item("EX21").Total = wEXENTO_21
                    wCONCEPTOS.Item("21").Exento = wEXENTO_21
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                End If
            End If
            '-------------------------------------------------------------------------------------------------
            wCONCEPTOS.Item("EXEN").Total += wCONCEPTOS.Item("EX21").Total
            '----------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary premium: pays f_vaca days × SueldoDiario × f_pvaca percent only when the
        ' worker's hire-date anniversary in the exercise year falls inside the payment window.
        ' That window is set by Frecuencia_PrimaVac.
        Dim wVAC As Integer = 0
        Dim wPVAC As Integer = 0
        Dim wFechaINI_pg As Date = Nothing
        Dim wFechaFIN_pg As Date = Nothing
        Dim wFECHA_PAGO As Boolean = False
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim wFecha_Ingreso As Date
            Dim wAnios As Double
            Dim wTOTAL As Double
            Dim wTEXT As String

            ' For company key "003" with CategoriaFactor "S", the proportional calculation is used
            ' instead and the method returns immediately.
            If wTRABAJADOR.ClaveCompania.Trim = "003" And wTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(wTRABAJADOR, wPERIODO, wCONCEPTOS, wCONCEPTOSANUALES)
                Return Nothing
            End If

            Dim wEXENTO_21 As Double = IIf(wCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' An unset FechaIngreso (the default Date) falls back to FechaAlta.
            wFecha_Ingreso = IIf(wTRABAJADOR.FechaIngreso = Nothing, wTRABAJADOR.FechaAlta, wTRABAJADOR.FechaIngreso)
            ' In a non-leap period, a 29 February hire date is moved to 28 February so that the
            ' anniversary text below forms a valid date.
            If wPERIODO.IsBisiesto = False Then
                If wFecha_Ingreso.Day.ToString = "29" And wFecha_Ingreso.Month.ToString = "2" Then
                    wFecha_Ingreso = wFecha_Ingreso.AddDays(-1)
                End If
            End If
            ' The anniversary is built as day/month of the hire date with Ejercicio as the year.
            ' CDate later reads this text using the current culture's date order.
            wTEXT = wFecha_Ingreso.Day.ToString & "/" & wFecha_Ingreso.Month.ToString & "/" & wPERIODO.Ejercicio.ToString.Trim

            ' "PA" uses the period's own dates as the window and always allows payment.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                wFechaINI_pg = wPERIODO.FechaInicial
                wFechaFIN_pg = wPERIODO.FechaFinal
                wFECHA_PAGO = True
            End If

            ' "IM" and "FM" use the whole month MesAcumula as the window, from day 1 to Dias_Mes.
            ' Payment is allowed only in the month's first period for "IM" or its last period for
            ' "FM". Any other frequency leaves wFECHA_PAGO False, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                wFechaINI_pg = "1" & "/" & wPERIODO.MesAcumula & "/" & wPERIODO.Ejercicio
                wFechaFIN_pg = wPERIODO.Dias_Mes & "/" & wPERIODO.MesAcumula & "/" & wPERIODO.Ejercicio
                If wPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    wFECHA_PAGO = True
                End If
                If wPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    wFECHA_PAGO = True
                End If
            End If

            wVAC = wTRABAJADOR.f_vaca
            wPVAC = wTRABAJADOR.f_pvaca

            ' Payment requires all of these: the pay flag is set, the hire date falls before the
            ' window starts, and the anniversary lies inside the window with both ends included. A
            ' hire inside the current window therefore gets no premium for it.
            If wFECHA_PAGO = True And wFecha_Ingreso < wFechaINI_pg And wFechaINI_pg <= CDate(wTEXT) And wFechaFIN_pg >= CDate(wTEXT) Then
                wAnios = DateDiff(DateInterval.Day, wFecha_Ingreso, wPERIODO.FechaInicial.AddMonths(-2)) / 365
                wAnios = Decimal.Truncate(wAnios)
                wAnios += 1
                ' Example: 12 days × 500 × 25/100 = 1500. Cap1 records the day count.
                wCONCEPTOS.Item("21").Total = wVAC * wTRABAJADOR.SueldoDiario * (wPVAC / 100)
                wCONCEPTOS.Item("21").Cap1 = wVAC

                '----------------------------------------------------------------------------------
                If Not wCONCEPTOSANUALES Is Nothing Then
                    Dim wConcAnual = wCONCEPTOSANUALES.Item("EX21")

                    If wPERIODO.IsAnioInicio Then
                        wTOTAL = wEXENTO_21
                    Else
                        wTOTAL = If(wEXENTO_21.ToString.Trim = wConcAnual.AcumuladoAnual.ToString.Trim, 0, wEXENTO_21 - wConcAnual.AcumuladoAnual)
                    End If

                    If wTOTAL < 0 Then
                        wTOTAL = 0
                    End If

                    If wTOTAL > wCONCEPTOS.Item("21").Total Then
                        wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    Else
                        If wTOTAL > 0 Then
                            wCONCEPTOS.Item("EX21").Total = wTOTAL
                            wCONCEPTOS.Item("21").Exento = wTOTAL
                            wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                        ElseIf wTOTAL = 0 Then
                            wCONCEPTOS.Item("EX21").Total = 0
                            wCONCEPTOS.Item("21").Exento = 0
                            wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                        End If
                    End If
                Else
                    ' Without annual data, the per-period cap applies, as in the dispatcher.
                    If wEXENTO_21 > wCONCEPTOS.Item("21").Total And wCONCEPTOS.Item("21").Total >= 0 Then
                        wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("21").Total - wEXENTO_21
                        wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    Else
                        wCONCEPTOS.Item("EX21").Total = wEXENTO_21
                        wCONCEPTOS.Item("21").Exento = wEXENTO_21
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            '-------------------------------------------------------------------------------------------------
            wCONCEPTOS.Item("EXEN").Total += wCONCEPTOS.Item("EX21").Total
            '----------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Premium taken only from captured values. If "21" is not captured, its existing Total is
        ' still split against the cap below.
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim wTOTAL As Double
            Dim wEXENTO_21 As Double = IIf(wCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If wCONCEPTOS.Item("21").Capturado Then
                If wCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Cap2 is overwritten with f_pvaca and used as the percentage. For example, 6
                    ' days × 500 × 25/100 = 750. When Cap1 is zero, Cap3 is the fixed amount.
                    wCONCEPTOS.Item("21").Cap2 = wTRABAJADOR.f_pvaca
                    wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap1 * wTRABAJADOR.SueldoDiario * (wCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    wCONCEPTOS.Item("21").Total = wCONCEPTOS.Item("21").Cap3
                End If
            End If


            If Not wCONCEPTOSANUALES Is Nothing Then
                Dim wConcAnual = wCONCEPTOSANUALES.Item("EX21")

                If wPERIODO.IsAnioInicio Then
                    wTOTAL = wEXENTO_21
                Else
                    ' Here the remainder is a plain subtraction, with no text-equality check, and
                    ' is then clamped at zero below.
                    wTOTAL = wEXENTO_21 - wConcAnual.AcumuladoAnual
                End If

                If wTOTAL < 0 Then
                    wTOTAL = 0
                End If

                If wTOTAL > wCONCEPTOS.Item("21").Total Then
                    wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                Else
                    If wTOTAL > 0 Then
                        wCONCEPTOS.Item("EX21").Total = wTOTAL
                        wCONCEPTOS.Item("21").Exento = wTOTAL
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    Else
                        wCONCEPTOS.Item("EX21").Total = 0
                        wCONCEPTOS.Item("21").Exento = 0
                        wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else

                ' Without annual data, the per-period cap rules of the other variants apply.
                If wEXENTO_21 > wCONCEPTOS.Item("21").Total And wCONCEPTOS.Item("21").Total >= 0 Then
                    wCONCEPTOS.Item("EX21").Total = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("21").Total - wEXENTO_21
                    wCONCEPTOS.Item("21").Exento = wCONCEPTOS.Item("21").Total
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                Else
                    wCONCEPTOS.Item("EX21").Total = wEXENTO_21
                    wCONCEPTOS.Item("21").Exento = wEXENTO_21
                    wCONCEPTOS.Item("21").Gravado = wCONCEPTOS.Item("21").Total - wCONCEPTOS.Item("21").Exento
                End If
            End If
            '-------------------------------------------------------------------------------------------------
            wCONCEPTOS.Item("EXEN").Total += wCONCEPTOS.Item("EX21").Total
            '----------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Cap1 is the amount. Otherwise the existing Total is kept. Either way the
        ' amount is fully taxable and added to PGR1.
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If wCONCEPTOS.Item("21A").Capturado Then
                wCONCEPTOS.Item("21A").Total = wCONCEPTOS.Item("21A").Cap1
            End If

            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("21A").Total
            wCONCEPTOS.Item("21A").Exento = 0
            wCONCEPTOS.Item("21A").Gravado = wCONCEPTOS.Item("21A").Total - wCONCEPTOS.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first nonzero value among Cap1, Cap2 and Cap3 becomes the Total, whatever
            ' Capturado says. With all three zero, the prior Total is kept and still added to
            ' PGR1.
            If wCONCEPTOS.Item("22").Cap1 <> 0 Then
                wCONCEPTOS.Item("22").Total = wCONCEPTOS.Item("22").Cap1
            ElseIf wCONCEPTOS.Item("22").Cap2 <> 0 Then
                wCONCEPTOS.Item("22").Total = wCONCEPTOS.Item("22").Cap2
            ElseIf wCONCEPTOS.Item("22").Cap3 <> 0 Then
                wCONCEPTOS.Item("22").Total = wCONCEPTOS.Item("22").Cap3
            End If
            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("22").Total
            wCONCEPTOS.Item("22").Exento = 0
            wCONCEPTOS.Item("22").Gravado = (wCONCEPTOS.Item("22").Total - wCONCEPTOS.Item("22").Exento)
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 is the amount. The total is fully taxable and added to PGR1.
            If wCONCEPTOS.Item("23").Capturado Then
                wCONCEPTOS.Item("23").Total = wCONCEPTOS.Item("23").Cap1
            End If
            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("23").Total
            wCONCEPTOS.Item("23").Exento = 0
            wCONCEPTOS.Item("23").Gravado = wCONCEPTOS.Item("23").Total - wCONCEPTOS.Item("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If wCONCEPTOS.Item("24").Capturado Then
                ' The captured amount is negated; for example, Cap1 200 gives a Total of −200.
                ' This concept is not added to PGR1, and its Gravado is the negative total.
                wCONCEPTOS.Item("24").Total = wCONCEPTOS.Item("24").Cap1 * -1
            End If
            wCONCEPTOS.Item("24").Exento = 0
            wCONCEPTOS.Item("24").Gravado = wCONCEPTOS.Item("24").Total - wCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same rule as "22": the first nonzero of Cap1, Cap2 and Cap3 wins, otherwise the
            ' prior Total stays.
            If wCONCEPTOS.Item("25").Cap1 <> 0 Then
                wCONCEPTOS.Item("25").Total = wCONCEPTOS.Item("25").Cap1
            ElseIf wCONCEPTOS.Item("25").Cap2 <> 0 Then
                wCONCEPTOS.Item("25").Total = wCONCEPTOS.Item("25").Cap2
            ElseIf wCONCEPTOS.Item("25").Cap3 <> 0 Then
                wCONCEPTOS.Item("25").Total = wCONCEPTOS.Item("25").Cap3
            End If
            '----------------------------------------------------------------------------------
            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("25").Total
            wCONCEPTOS.Item("25").Exento = 0
            wCONCEPTOS.Item("25").Gravado = (wCONCEPTOS.Item("25").Total - wCONCEPTOS.Item("25").Exento)
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' DIAS_MES is the number of days in the month of FechaInicial, used as the default
            ' divisor below.
            Dim DIAS_MES As Integer = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
            ' Paid days are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS. All of these
            ' concepts must already be computed.
            Dim wDVAC As Double = wCONCEPTOS.Item("DVIG").Total + wCONCEPTOS.Item("DVAC").Total + wCONCEPTOS.Item("SEPD").Total + wCONCEPTOS.Item("DPEND").Total
            wDVAC -= wCONCEPTOS.Item("DIASF").Total + wCONCEPTOS.Item("DIASP").Total + wCONCEPTOS.Item("DIASS").Total
            If wCONCEPTOS.Item("27").Capturado Then
                ' Cap1 is a monthly amount prorated over the paid days. The divisor is 30 for
                ' company key "008", 15 for CategoriaFactor "C", and the month's day count
                ' otherwise. For example, 3000 / 31 × 15 ≈ 1451.61.
                If wTRABAJADOR.ClaveCompania.Trim = "008" Then
                    wCONCEPTOS.Item("27").Total = wCONCEPTOS.Item("27").Cap1 / 30 * wDVAC
                Else
                    If wTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        wCONCEPTOS.Item("27").Total = wCONCEPTOS.Item("27").Cap1 / 15 * wDVAC
                    Else
                        wCONCEPTOS.Item("27").Total = wCONCEPTOS.Item("27").Cap1 / DIAS_MES * wDVAC
                    End If

                End If
            End If

            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("27").Total
            wCONCEPTOS.Item("27").Exento = 0
            wCONCEPTOS.Item("27").Gravado = wCONCEPTOS.Item("27").Total - wCONCEPTOS.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************************************************

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 is the amount. The total is fully taxable and added to PGR1.
            If wCONCEPTOS.Item("27B").Capturado Then
                wCONCEPTOS.Item("27B").Total = wCONCEPTOS.Item("27B").Cap1
            End If
            wCONCEPTOS.Item("PGR1").Total += wCONCEPTOS.Item("27B").Total
            wCONCEPTOS.Item("27B").Exento = 0
            wCONCEPTOS.Item("27B").Gravado = wCONCEPTOS.Item("27B").Total - wCONCEPTOS.Item("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


End Class
