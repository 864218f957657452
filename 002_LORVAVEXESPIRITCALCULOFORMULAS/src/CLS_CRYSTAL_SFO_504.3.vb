' Calculates payroll concepts for vacation pay, proportional vacation, the vacation premium and
' several captured earnings and deductions, one function per concept code, each writing Total,
' Exento and Gravado into the shared concept collection. Most functions add their total to the
' running "PGR1" entry, and the premium variants add the exempt part held in "EX21" to "EXEN", so
' these accumulators grow with every call. Order matters: the proportional premium reads the
' totals of "20" and "20A", and p_20A_VacacionesProporcionNom marks "21" as captured, which
' changes the branch p_21_PRIMA_VACACIONAL_ takes. p_21_PRIMA_VACACIONAL_ routes to the
' proportional, anniversary or captured variant by company key and gPARAMS02.TipoPrimaVacacional.
' Every function catches its own exceptions, shows the message and returns, so concepts already
' updated in that call stay as written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay. Captured days in Cap1 are paid at the daily salary, and otherwise Cap2 is
    ''' taken as a fixed amount. Uncaptured, the days come from "DVAC". Example: Cap1 = 5,
    ''' SueldoDiario = 400 gives Total 2000. The result is fully taxed.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days back into the vacation-days concept so
                            ' "DVAC" shows the same days that were paid.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' With no capture and no positive "DVAC" days, Total keeps whatever value
                        ' it already had and is still added to PGR1 below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the vacation share for the days worked in this period. It takes the yearly vacation
    ''' days from the integration table row for the worker type and seniority, divides them by 365,
    ''' and multiplies by the period days and the daily salary.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim rowsIntegracion As DataRow()
                Dim dias_vacaciones_jefe As Integer
                Dim porc_ As Double
                Dim dias_anuales_prima As Double
                Dim mdiasenmes As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
                Dim BISIESTO As Integer
                Dim cAntiguedad As Integer
                BISIESTO = 0
                ' Adds one extra day only when all of these hold: the month has 31 days, the
                ' category starts with "Q", the period is the month-end one, the worker type
                ' starts with "C", and PagoConfianza is set.
                If mdiasenmes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    BISIESTO = 1
                End If
                ' Completed years at the period end, plus one. A hire in December and a
                ' period ending the next January give 0 + 1 = 1, which is the antiguedad key
                ' looked up below.
                cAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Both values go into the filter as quoted text. If no row matches, the days and
                ' percentage stay at zero and "20A" comes out as 0.
                rowsIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & cAntiguedad & "'")
                dias_vacaciones_jefe = 0
                porc_ = 0.0
                dias_anuales_prima = 0.0


                If rowsIntegracion.Length > 0 Then
                    dias_vacaciones_jefe = rowsIntegracion(0)("dias_vacaciones")
                    porc_ = rowsIntegracion(0)("porcentaje_prima")
                    ' Integer days divided with / give a fractional daily accrual. Example: 12
                    ' days / 365 = 0.032877.
                    dias_anuales_prima = (dias_vacaciones_jefe / 365)
                End If


                ' Setting "21" as captured with this daily fraction makes a later
                ' p_21_PRIMA_VACACIONAL_ call take its captured branch, which pays Cap1 ×
                ' SueldoDiario × f_pvaca/100 instead of the configured variant.
                .Item("21").Cap1 = dias_anuales_prima
                .Item("21").Capturado = True
                .Item("20A").Cap1 = dias_anuales_prima
                ' Example: 0.032877 × (15 DNOM + 0 DPEND + 1 extra day) × 400 = 210.41.
                .Item("20A").Total = (dias_anuales_prima * (.Item("DNOM").Total + .Item("DPEND").Total + BISIESTO) * mTRABAJADOR_.SueldoDiario)
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Vacation premium entry point. A captured premium is computed here with a per-period
    ''' exemption cap, and an uncaptured one is handed to a variant chosen by company key and
    ''' premium type.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' The exemption cap is 15 days of either the UMA daily value or the minimum wage,
                ' chosen by the concept's Exento_UMA flag. Example: UMA_Diario 100 gives 1500.
                Dim maxExen As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 holds days. Example: 12 days × 400 × 25/100 = 1200.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If
                    ' EX21 is reset so an earlier value never leaks into this period. Unlike the
                    ' variants, this captured branch does not add EX21 to EXEN.
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 Then
                        If .Item("21").Total <> 0 Then
                            ' Under the cap the whole premium is exempt. Otherwise the cap is
                            ' exempt and the rest is taxed. Example: Total 2000 with cap 1500
                            ' gives Exento 1500 and Gravado 500.
                            If maxExen > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - maxExen
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = maxExen
                                .Item("21").Exento = maxExen
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                Else
                    ' For key "003", only CategoriaFactor "C" gets a premium here. Any other "003"
                    ' category leaves "21" untouched, because the type switch below skips "003".
                    If mTRABAJADOR_.ClaveCompania.Trim = "003" And mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                    End If
                    If mTRABAJADOR_.ClaveCompania.Trim <> "003" Then
                        ' An unrecognised TipoPrimaVacacional value calls no variant, so "21"
                        ' keeps its prior values.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. It is a percentage of this period's vacation pay ("20" plus "20A"),
    ''' with the exemption limited to what remains of the yearly cap when annual accumulations are
    ''' supplied.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim c_Exen As Double

                Dim maxExen As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Captured options are tried in order: Cap1 as days, Cap2 as a fixed amount, then
                ' Cap3 as a percentage of the vacation totals. The first nonzero one wins.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Example: "20" 2000 plus "20A" 197.26 at f_pvaca 25 gives 549.32. Cap1
                    ' records the combined days behind it.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR_.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With annual data, the exemption left is the cap minus the "EX21" amount already
                ' accumulated this year. The first period of the year starts from the full cap.
                If mCONCEPTOSANUALES_ IsNot Nothing Then
                    Dim cto_Ext As CLS_CONCEPTO
                    cto_Ext = mCONCEPTOSANUALES_.Item("EX21")
                    If mPERIODO_.IsAnioInicio Then
                        c_Exen = maxExen
                    Else
                        ' Equal amounts are compared as text. A match leaves nothing to exempt,
                        ' the same result the subtraction would give.
                        If maxExen.ToString = cto_Ext.AcumuladoAnual.ToString Then
                            c_Exen = 0
                        Else
                            c_Exen = maxExen - cto_Ext.AcumuladoAnual
                        End If
                    End If
                    ' Example: cap 1500, accumulated 1000 leaves 500. A premium of 549.32 then
                    ' gives Exento 500 and Gravado 49.32. A cap already exceeded is clamped to 0.
                    If c_Exen < 0 Then c_Exen = 0
                    If c_Exen > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If c_Exen > 0 Then
                            .Item("EX21").Total = c_Exen
                            .Item("21").Exento = c_Exen
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Without annual data only the per-period cap applies. A zero or negative
                    ' total gets no exemption.
                    If maxExen > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - maxExen
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = If(.Item("21").Total > 0, maxExen, 0.0)
                        .Item("21").Exento = .Item("EX21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Adds this period's exempt premium to the running exempt total. Calling the
                ' function twice in one calculation would add it twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium. The full yearly premium is paid in the one period whose window contains
    ''' the hire anniversary in the fiscal year. How that window is built depends on
    ''' Frecuencia_PrimaVac.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim rowsIntegracion As DataRow()
                Dim fecha_Ingreso As Date
                Dim Antiguedad_ As Double
                Dim dias_vacaciones_jefe As Integer = 0
                Dim porc_ As Integer = 0
                Dim maxExen As Double
                Dim c_Exen As Double
                Dim t As String
                Dim df_inicial As Date
                Dim df_Final As Date
                Dim generaPrima As Boolean = False
                ' Key "003" with CategoriaFactor "S" (untrimmed) is delegated to the proportional
                ' variant. That variant adds to EXEN itself, which is why the EXEN line below sits
                ' inside the Else.
                If mTRABAJADOR_.ClaveCompania.Trim = "003" And mTRABAJADOR_.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                Else
                    maxExen = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' An unset hire date (the Date default) falls back to FechaAlta.
                    fecha_Ingreso = IIf(mTRABAJADOR_.FechaIngreso = #12:00:00 AM#, mTRABAJADOR_.FechaAlta, mTRABAJADOR_.FechaIngreso)
                    ' A 29 February hire is moved to the 28th when the period is not in a leap
                    ' year, so the anniversary text below still parses as a date.
                    If mPERIODO_.IsBisiesto = False And fecha_Ingreso.Day.ToString() = "29" And fecha_Ingreso.Month.ToString() = "2" Then
                        fecha_Ingreso = fecha_Ingreso.AddDays(-1)
                    End If
                    ' Anniversary text in day/month/year order for the period's Ejercicio. CDate
                    ' parses it with the current culture, so a day-first date format is required.
                    t = fecha_Ingreso.Day.ToString & "/" & fecha_Ingreso.Month.ToString & "/" & mPERIODO_.Ejercicio.ToString.Trim()
                    ' "PA" uses the period's own dates as the window, so any period can pay.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        df_inicial = mPERIODO_.FechaInicial
                        df_Final = mPERIODO_.FechaFinal
                        generaPrima = True
                    End If
                    ' "IM" and "FM" use the whole accumulation month as the window, but pay only
                    ' in the month-start period ("IM") or the month-end period ("FM"). Any other
                    ' frequency never sets generaPrima, so nothing is paid.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        df_inicial = CDate("1" & "/" & mPERIODO_.MesAcumula & "/" & mPERIODO_.Ejercicio)
                        df_Final = CDate(mPERIODO_.Dias_Mes & "/" & mPERIODO_.MesAcumula & "/" & mPERIODO_.Ejercicio)
                        If mPERIODO_.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            generaPrima = True
                        End If
                        If mPERIODO_.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            generaPrima = True
                        End If
                    End If
                    dias_vacaciones_jefe = mTRABAJADOR_.f_vaca
                    porc_ = mTRABAJADOR_.f_pvaca
                    ' Pays only when the worker was hired before the window opens and the
                    ' anniversary falls inside it. Example: hire 10/03/2015, Ejercicio 2024, PA
                    ' period 01/03/2024–15/03/2024 pays, while 16/03–31/03 does not.
                    If generaPrima And fecha_Ingreso < df_inicial And df_inicial <= CDate(t) And df_Final >= CDate(t) Then
                        Antiguedad_ = (DateDiff(DateInterval.Day, fecha_Ingreso, mPERIODO_.FechaInicial.AddMonths(-2)) / 365)
                        Antiguedad_ = System.Convert.ToDouble(Decimal.Truncate(CDec(Antiguedad_)))
                        Antiguedad_ += 1
                        ' Example: f_vaca 12 days × 400 × 25/100 = 1200. Cap1 records the days.
                        .Item("21").Total = dias_vacaciones_jefe * mTRABAJADOR_.SueldoDiario * (porc_ / 100)
                        .Item("21").Cap1 = dias_vacaciones_jefe
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" Then
                            ' For key "009", the yearly premium is cut to a daily share in Cap3
                            ' and then rescaled by the integer computed on the next line.
                            .Item("21").Cap3 = (.Item("21").Total / 365)
                            ' 16/01/2014
                            Dim AninverServ As Integer = CInt(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_Ingreso.Day.ToString() & "/" & fecha_Ingreso.Month.ToString() & "/" & Date.Now.Year())) And mPERIODO_.FechaFinal >= (CDate(fecha_Ingreso.Day.ToString() & "/" & fecha_Ingreso.Month.ToString() & "/" & Date.Now.Year())))
                            .Item("21").Total = (.Item("21").Cap3 * AninverServ)

                        End If
                        ' Same remaining-yearly-cap logic as the proportional variant, with both
                        ' amounts trimmed before the text comparison.
                        If mCONCEPTOSANUALES_ IsNot Nothing Then
                            Dim cto_Ext As CLS_CONCEPTO
                            cto_Ext = mCONCEPTOSANUALES_.Item("EX21")
                            If mPERIODO_.IsAnioInicio Then
                                c_Exen = maxExen
                            Else

                                If maxExen.ToString.Trim = cto_Ext.AcumuladoAnual.ToString.Trim Then
                                    c_Exen = 0
                                Else
                                    c_Exen = maxExen - cto_Ext.AcumuladoAnual
                                End If
                            End If
                            If c_Exen < 0 Then c_Exen = 0
                            If c_Exen > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf c_Exen > 0 Then
                                .Item("EX21").Total = c_Exen
                                .Item("21").Exento = c_Exen
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf c_Exen = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            If maxExen > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - maxExen
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = If(.Item("21").Total > 0, maxExen, 0.0)
                                .Item("21").Exento = .Item("EX21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' Runs whether or not a premium was generated this period, so it adds whatever
                    ' "EX21" currently holds.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only premium. Nothing is computed unless "21" is marked captured, yet the exemption
    ''' split and the EXEN addition still run on the existing total.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim maxExen As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' The worker's premium percentage is stored in Cap2 and then applied.
                        ' Example: 10 days × 400 × 25/100 = 1000.
                        .Item("21").Cap2 = mTRABAJADOR_.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        ' Without days, Cap3 is taken as a fixed amount. This differs from the
                        ' proportional variant, where Cap3 is a percentage.
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If mCONCEPTOSANUALES_ IsNot Nothing Then
                    Dim cto_Ext As CLS_CONCEPTO
                    Dim c_Exen As Double
                    cto_Ext = mCONCEPTOSANUALES_.Item("EX21")
                    If mPERIODO_.IsAnioInicio Then
                        c_Exen = maxExen
                    Else
                        ' No text comparison here. A cap already used up goes negative and is
                        ' clamped to 0 on the next line.
                        c_Exen = maxExen - cto_Ext.AcumuladoAnual
                    End If
                    If c_Exen < 0 Then c_Exen = 0
                    If c_Exen > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If c_Exen > 0 Then
                            .Item("EX21").Total = c_Exen
                            .Item("21").Exento = c_Exen
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Per-period cap only, as in the other variants when no annual accumulations
                    ' are passed.
                    If maxExen > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - maxExen
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = If(.Item("21").Total > 0, maxExen, 0.0)
                        .Item("21").Exento = .Item("EX21").Total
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
    ''' Prior-year vacation premium. A captured Cap1 becomes the total, and the whole amount is
    ''' taxed and added to PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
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
    ''' Productivity award. It uses the first nonzero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado, and when all are zero Total keeps its previous value.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Gratification. When captured it is the Cap1 amount, fully taxed and added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Deduction for an overpayment. The captured amount is negated, and it is not added to PGR1.
    ''' Example: Cap1 300 gives Total −300 and Gravado −300.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive, chosen with the same first-nonzero rule as the productivity award.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Rent support. The captured Cap1 is prorated by the days actually paid in the period.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim dias As Double
                Dim mdiasenmes As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
                ' Paid days are the valid, vacation, "SEPD" and pending days, minus the "DIASF",
                ' "DIASP" and "DIASS" days.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dias -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                If .Item("27").Capturado = True Then
                    ' The divisor is 30 for key "008", 15 for CategoriaFactor "C", and otherwise
                    ' the days in the period's starting month. Example: Cap1 3000 over 15 paid
                    ' days gives 1500 with 30, and 1451.61 in a 31-day month.
                    If mTRABAJADOR_.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30 * dias)
                    Else
                        If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15 * dias)
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / mdiasenmes * dias)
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


End Class
