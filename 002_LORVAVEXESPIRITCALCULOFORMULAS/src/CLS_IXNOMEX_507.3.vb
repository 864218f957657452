' Computes vacation pay, proportional vacation, vacation premium and several bonus and deduction
' payroll concepts for one worker in one period. Each method writes Total, Cap1, Exento and
' Gravado into entries of a shared concept collection keyed by code. Inputs are captured values
' (Capturado, Cap1 to Cap3) or day counts already stored in other entries. Taxable amounts are
' added to the PGR1 accumulator and exempt vacation-premium amounts to EXEN.
' p_21_PRIMA_VACACIONAL_ picks a variant by company key, factor category and
' gPARAMS02.TipoPrimaVacacional, and those variants read concepts 20 and 20A, so the vacation
' methods must run first. Each method catches its own errors and shows them in a message box, so
' the collection may be left partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES.Extensions
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay, concept 20. When captured, Cap1 holds days, paid at the daily salary and
    ''' copied to DVAC.Cap1; with Cap1 zero, Cap2 is taken as a fixed amount. When not captured,
    ''' DVAC.Total supplies the days: for example, 6 days at a daily salary of 500 gives Total 3000
    ''' and Cap1 6. The whole amount is taxable.
    ''' </summary>
    Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_TRABAJADORc
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
            X = mTRABAJADOR
            mCONCEPT = mCONCEPTOS
            If mCONCEPT("20").Capturado Then
                If mCONCEPT("20").Cap1 <> 0 Then
                    mCONCEPT("20").Total = mCONCEPT("20").Cap1 * X.SueldoDiario
                    mCONCEPT("DVAC").Cap1 = mCONCEPT("20").Cap1
                Else
                    mCONCEPT("20").Total = mCONCEPT("20").Cap2
                End If
            Else
                ' Not captured and no positive DVAC days: Total keeps whatever value it already
                ' held, and that value is still added to PGR1 below.
                If mCONCEPT("DVAC").Total > 0 Then
                    mCONCEPT("20").Total = X.SueldoDiario * mCONCEPT("DVAC").Total
                    mCONCEPT("20").Cap1 = mCONCEPT("DVAC").Total
                End If
            End If
            ' PGR1 accumulates the taxable total of each concept processed by the methods here, so
            ' each method must run once per calculation.
            mCONCEPT("PGR1").Total += mCONCEPT("20").Total
            mCONCEPT("20").Exento = 0
            mCONCEPT("20").Gravado = (mCONCEPT("20").Total - mCONCEPT("20").Exento)
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation, concept 20A: a daily accrual factor from the seniority table times
    ''' paid days times daily salary. It also marks concept 21 as captured with that factor, which
    ''' steers the later premium calculation.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim antiguedad As Integer
            ' Days in the calendar month of the period start, used only to detect 31-day months.
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(periodo.FechaInicial), (Month(periodo.FechaInicial)))
            Dim propocion As Integer = 0
            ' Adds one paid day only when every condition holds: a 31-day month, a category
            ' starting with Q, the last period of the month, a worker type starting with C, and
            ' the PagoConfianza parameter switched on.
            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin = True And Mid(empleado.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                propocion = 1
            End If

            ' Completed years plus one. A December hire with a period ending the next January
            ' gives 0 + 1 = 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the seniority row for the worker type and year of service. Single quotes in
            ' the type are doubled so the filter expression stays valid, and seniority is compared
            ' as a quoted literal.
            Dim rowsTIPOSINTEGRACION() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
            Dim v_vaca_new As Integer = 0
            Dim v_pvaca_new As Double = 0
            Dim f_vaca_c As Double = 0
            ' With no matching row, every factor stays 0, so concept 20A and the captured Cap1 of
            ' concept 21 both end up 0.
            If rowsTIPOSINTEGRACION.Length > 0 Then
                v_vaca_new = rowsTIPOSINTEGRACION(0)("dias_vacaciones")
                v_pvaca_new = rowsTIPOSINTEGRACION(0)("porcentaje_prima")
                ' Converts annual vacation days into a per-day accrual: 12 days gives 12 / 365,
                ' about 0.03288.
                f_vaca_c = v_vaca_new / 365
            End If
            ' Setting Capturado with Cap1 as the factor makes p_21_PRIMA_VACACIONAL_, if it runs
            ' afterwards, take its captured branch and multiply this factor by daily salary and
            ' f_pvaca.
            mCONCEPT("21").Cap1 = f_vaca_c
            mCONCEPT("21").Capturado = True
            mCONCEPT("20A").Cap1 = f_vaca_c
            ' Worked example: factor 0.03288 times (15 DNOM days + 0 DPEND + 1 extra day) times a
            ' daily salary of 500 is about 263.01.
            mCONCEPT("20A").Total = f_vaca_c * (mCONCEPT("DNOM").Total + mCONCEPT("DPEND").Total + propocion) * empleado.SueldoDiario
            mCONCEPT("20A").Exento = 0
            mCONCEPT("20A").Gravado = mCONCEPT("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium, concept 21, entry point. When captured, it computes the amount and
    ''' exemption directly. When not captured, it hands off to the anniversary, proportional or
    ''' captured variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Exemption cap is 15 daily units, in UMA or minimum wage according to the concept's
            ' Exento_UMA flag.
            Dim uma_cien As Double = IIf(mCONCEPT("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mCONCEPT("21").Capturado Then
                If mCONCEPT("21").Cap1 <> 0 Then
                    ' Cap1 counts days: 12 days at a daily salary of 500 with f_pvaca 25 gives 12
                    ' × 500 × 0.25 = 1500.
                    mCONCEPT("21").Total = mCONCEPT("21").Cap1 * empleado.SueldoDiario * (empleado.f_pvaca / 100)
                Else
                    If mCONCEPT("21").Cap2 <> 0 Then
                        mCONCEPT("21").Total = mCONCEPT("21").Cap2
                    Else
                        mCONCEPT("21").Total = 0
                    End If
                End If

                ' Cleared first so that a zero Total leaves no exemption from an earlier run.
                mCONCEPT("EX21").Total = 0
                If mCONCEPT("21").Total <> 0 Then
                    ' Below the cap, the whole premium is exempt. Otherwise only the cap is exempt
                    ' and the rest is taxable: with a cap of 1600, a Total of 1500 is fully
                    ' exempt, while a Total of 2000 gives 1600 exempt and 400 taxable.
                    If uma_cien > mCONCEPT("21").Total Then
                        mCONCEPT("EX21").Total = mCONCEPT("21").Total
                        mCONCEPT("PGR1").Total += (mCONCEPT("21").Total - uma_cien)
                        mCONCEPT("21").Exento = mCONCEPT("21").Total
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    Else
                        mCONCEPT("EX21").Total = uma_cien
                        mCONCEPT("21").Exento = uma_cien
                        mCONCEPT("21").Gravado = mCONCEPT("21").Total - mCONCEPT("21").Exento
                    End If
                End If

            Else
                ' Company "003" goes to the anniversary variant only for factor category C, and
                ' other companies never do so through this check. Other categories of that company
                ' get no computation here.
                If empleado.ClaveCompania.Trim = "003" And empleado.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(empleado, periodo, mCONCEPT, mCONCEPTANUAL)
                End If
                If empleado.ClaveCompania.Trim <> "003" Then
                    ' Any TipoPrimaVacacional other than P, A or C leaves concept 21 untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(empleado, periodo, mCONCEPT, mCONCEPTANUAL)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(empleado, periodo, mCONCEPT, mCONCEPTANUAL)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(empleado, periodo, mCONCEPT, mCONCEPTANUAL)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium. The premium is a percentage of the vacation amounts already computed
    ''' in concepts 20 and 20A. Its exemption is the yearly cap minus what EX21 has already used
    ''' this year.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CONANUAL As CLS_CONCEPTO
            Dim uma_sincuenta As Double = IIf(mCONCEPT("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim EXENTO As Double
            If mCONCEPT("21").Capturado Then
                If mCONCEPT("21").Cap1 <> 0 Then
                    mCONCEPT("21").Total = mCONCEPT("21").Cap1 * empleado.SueldoDiario * (empleado.f_pvaca / 100)
                Else
                    If mCONCEPT("21").Cap2 <> 0 Then
                        mCONCEPT("21").Total = mCONCEPT("21").Cap2
                    Else
                        ' Cap3 is a percentage applied to the combined vacation totals, unlike
                        ' Cap1, which holds days, and Cap2, which holds an amount.
                        If mCONCEPT("21").Cap3 <> 0 Then
                            mCONCEPT("21").Total = (mCONCEPT("20").Total + mCONCEPT("20A").Total) * (mCONCEPT("21").Cap3 / 100)
                        Else
                            mCONCEPT("21").Total = 0
                        End If

                    End If
                End If
            Else
                ' Example: 20 total 3000 plus 20A total 263.01 at f_pvaca 25 gives 815.75. Cap1
                ' records the combined day figures of both concepts.
                mCONCEPT("21").Total = (mCONCEPT("20").Total + mCONCEPT("20A").Total) * (empleado.f_pvaca / 100)
                mCONCEPT("21").Cap1 = mCONCEPT("20").Cap1 + mCONCEPT("20A").Cap1
            End If
            ' With an annual collection, the remaining exemption is the cap minus the EX21
            ' accumulated this year. The first period of the year always starts from the full cap.
            If Not mCONCEPTANUAL Is Nothing Then
                CONANUAL = mCONCEPTANUAL("EX21")
                If periodo.IsAnioInicio = True Then
                    EXENTO = uma_sincuenta
                Else

                    ' Cap and accumulation are compared through their text forms. An exact textual
                    ' match means the cap is used up, otherwise the difference is taken.
                    If uma_sincuenta.ToString = CONANUAL.AcumuladoAnual.ToString Then
                        EXENTO = 0
                    Else
                        EXENTO = uma_sincuenta - CONANUAL.AcumuladoAnual
                    End If
                End If
                ' Clamped so an accumulation above the cap gives no exemption rather than a
                ' negative one. For example, a cap of 1600 and 1200 accumulated leave 400: a Total
                ' of 815.75 then gives 400 exempt and 415.75 taxable.
                If EXENTO < 0 Then EXENTO = 0
                If EXENTO > mCONCEPT("21").Total Then
                    mCONCEPT("EX21").Total = mCONCEPT("21").Total
                    mCONCEPT("21").Exento = mCONCEPT("21").Total
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                Else
                    If EXENTO > 0 Then
                        mCONCEPT("EX21").Total = EXENTO
                        mCONCEPT("21").Exento = EXENTO
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    Else
                        mCONCEPT("EX21").Total = 0
                        mCONCEPT("21").Exento = 0
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    End If


                End If
            Else
                ' Without an annual collection, the cap applies to this period alone. A Total at
                ' or above the cap, or a Total of zero or less, falls to the branch that sets
                ' Exento to the cap.
                If uma_sincuenta > mCONCEPT("21").Total And mCONCEPT("21").Total > 0 Then
                    mCONCEPT("EX21").Total = mCONCEPT("21").Total
                    mCONCEPT("PGR1").Total += (mCONCEPT("21").Total - uma_sincuenta)
                    mCONCEPT("21").Exento = mCONCEPT("21").Total
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                Else
                    mCONCEPT("EX21").Total = uma_sincuenta
                    mCONCEPT("21").Exento = uma_sincuenta
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                End If
            End If

            ' EXEN collects the exempt premium for later totals. It is added whichever branch set
            ' EX21.
            mCONCEPT("EXEN").Total += mCONCEPT("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium. It pays a full year's premium in the period whose window contains the
    ''' hire anniversary within the fiscal year, and company "003" with category S is sent to the
    ''' proportional variant instead.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CONANUAL As CLS_CONCEPTO
            Dim fecha_ing As DateTime
            Dim vaca As Double
            Dim v_vaca As Integer = 0
            Dim v_pvaca As Integer = 0
            Dim fperiodo As String
            Dim f_perIni As DateTime
            Dim f_perFin As DateTime
            Dim prima_vacacional_pagada As Boolean = False
            Dim EXENTO As Double
            Dim uma_sincuenta As Double

            If empleado.ClaveCompania.Trim = "003" And empleado.CategoriaFactor = "S" Then
                ' Exits straight after delegating, because the proportional variant adds its own
                ' EX21 to EXEN and a second addition here would count it twice.
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(empleado, periodo, mCONCEPT, mCONCEPTANUAL)
                Exit Function
            End If


            uma_sincuenta = IIf(mCONCEPT("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))


            ' A hire date equal to the default date value counts as unset, so the registration
            ' date FechaAlta is used instead.
            fecha_ing = IIf(empleado.FechaIngreso = #12:00:00 AM#, empleado.FechaAlta, empleado.FechaIngreso)
            ' In a non-leap period, a hire on 29 February moves back one day so that the
            ' anniversary text built below parses as a real date.
            If periodo.IsBisiesto = False Then
                If fecha_ing.Day.ToString = "29" And fecha_ing.Month.ToString = "2" Then
                    fecha_ing = fecha_ing.AddDays(-1)
                End If
            End If
            ' The text is day/month/year and is parsed as such whatever the regional date
            ' format.
            fperiodo = fecha_ing.Day.ToString & "/" & fecha_ing.Month.ToString & "/" & periodo.Ejercicio.ToString.Trim

            ' With frequency PA, the window is the period itself and payment is always allowed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                f_perIni = periodo.FechaInicial
                f_perFin = periodo.FechaFinal
                prima_vacacional_pagada = True
            End If
            ' With IM or FM, the window is the whole accumulation month of the fiscal year.
            ' Payment is allowed only in the month's first period (IM) or last period (FM). Any
            ' other frequency leaves payment disallowed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                f_perIni = CDate("1" & "/" & periodo.MesAcumula & "/" & periodo.Ejercicio)
                f_perFin = CDate(periodo.Dias_Mes & "/" & periodo.MesAcumula & "/" & periodo.Ejercicio)
                If periodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then prima_vacacional_pagada = True
                If periodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then prima_vacacional_pagada = True
            End If
            v_vaca = empleado.f_vaca
            ' Assigning to an Integer rounds any fractional premium percentage held in f_pvaca.
            v_pvaca = empleado.f_pvaca


            Dim dAniversario As Date = Date.ParseExact(fperiodo, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' Pays only when payment is allowed, the hire date falls before the window starts, and
            ' the anniversary falls inside the window, both ends included.
            If prima_vacacional_pagada = True And fecha_ing < f_perIni _
            And f_perIni <= dAniversario _
            And f_perFin >= dAniversario Then
                vaca = DateDiff(DateInterval.Day, fecha_ing, periodo.FechaInicial.AddMonths(-2)) / 365
                vaca = Decimal.Truncate(vaca)
                vaca += 1
                ' Full-year premium from the worker's own vacation days: 12 days × 500 × 25 / 100
                ' gives 1500. Cap1 keeps the day count.
                mCONCEPT("21").Total = v_vaca * empleado.SueldoDiario * (v_pvaca / 100)
                mCONCEPT("21").Cap1 = v_vaca

                ' For company "009", Cap3 holds the daily share of the annual premium, Total /
                ' 365, and the Total is rebuilt from that share times a day count.
                If empleado.ClaveCompania.Trim = "009" Then
                    mCONCEPT("21").Cap3 = mCONCEPT("21").Total / 365

                    Dim dias As Integer = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_ing.Day.ToString & "/" & fecha_ing.Month.ToString & "/" & System.DateTime.Now.Year))) And periodo.FechaFinal >= CDate(fecha_ing.Day.ToString & "/" & fecha_ing.Month.ToString & "/" & System.DateTime.Now.Year)
                    mCONCEPT("21").Total = mCONCEPT("21").Cap3 * dias
                End If

                ' Same exemption logic as the proportional variant, with the text comparison made
                ' on trimmed strings.
                If Not mCONCEPTANUAL Is Nothing Then
                    CONANUAL = mCONCEPTANUAL("EX21")
                    If periodo.IsAnioInicio = True Then
                        EXENTO = uma_sincuenta
                    Else
                        If uma_sincuenta.ToString.Trim = CONANUAL.AcumuladoAnual.ToString.Trim Then
                            EXENTO = 0
                        Else
                            EXENTO = uma_sincuenta - CONANUAL.AcumuladoAnual
                        End If

                    End If
                    If EXENTO < 0 Then EXENTO = 0
                    If EXENTO > mCONCEPT("21").Total Then
                        mCONCEPT("EX21").Total = mCONCEPT("21").Total
                        mCONCEPT("21").Exento = mCONCEPT("21").Total
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    Else
                        If EXENTO > 0 Then
                            mCONCEPT("EX21").Total = EXENTO
                            mCONCEPT("21").Exento = EXENTO
                            mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                        Else
                            ' After the clamp above, EXENTO cannot be negative, so only an exact
                            ' zero reaches this branch.
                            If EXENTO = 0 Then
                                mCONCEPT("EX21").Total = 0
                                mCONCEPT("21").Exento = 0
                                mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                            End If
                        End If
                    End If
                Else
                    If (uma_sincuenta > mCONCEPT("21").Total) And (mCONCEPT("21").Total > 0) Then
                        mCONCEPT("EX21").Total = uma_sincuenta
                        mCONCEPT("PGR1").Total += (mCONCEPT("21").Total - uma_sincuenta)
                        mCONCEPT("21").Exento = uma_sincuenta
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    Else
                        mCONCEPT("EX21").Total = mCONCEPT("21").Total
                        mCONCEPT("21").Exento = mCONCEPT("21").Total
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    End If
                End If
            End If
            ' Runs even when no premium was computed in this call, adding whatever EX21 already
            ' holds.
            mCONCEPT("EXEN").Total += mCONCEPT("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured premium. The amount comes only from captured values, and the yearly exemption
    ''' follows the same rules as the other variants.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CONANUAL As CLS_CONCEPTO
            Dim uma_sincuenta As Double = IIf(mCONCEPT("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim EXENTO As Double
            If mCONCEPT("21").Capturado Then
                ' Cap1 holds days: Cap2 is overwritten with the worker's premium percentage before
                ' use, so a captured Cap2 is ignored. With Cap1 zero, Cap3 is taken as the amount.
                If mCONCEPT("21").Cap1 <> 0 Then
                    mCONCEPT("21").Cap2 = empleado.f_pvaca
                    mCONCEPT("21").Total = mCONCEPT("21").Cap1 * empleado.SueldoDiario * (mCONCEPT("21").Cap2 / 100)
                Else
                    mCONCEPT("21").Total = mCONCEPT("21").Cap3
                End If
            End If
            If Not mCONCEPTANUAL Is Nothing Then
                CONANUAL = mCONCEPTANUAL("EX21")
                If periodo.IsAnioInicio = True Then
                    EXENTO = uma_sincuenta
                Else
                    ' Unlike the other variants, there is no textual equality check here: the
                    ' difference is taken directly and then clamped at zero.
                    EXENTO = uma_sincuenta - CONANUAL.AcumuladoAnual
                End If
                If EXENTO < 0 Then EXENTO = 0
                If EXENTO > mCONCEPT("21").Total Then
                    mCONCEPT("EX21").Total = mCONCEPT("21").Total
                    mCONCEPT("21").Exento = mCONCEPT("21").Total
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                Else
                    If EXENTO > 0 Then
                        mCONCEPT("EX21").Total = EXENTO
                        mCONCEPT("21").Exento = EXENTO
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    Else
                        mCONCEPT("EX21").Total = 0
                        mCONCEPT("21").Exento = 0
                        mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                    End If
                End If
            Else
                ' Without an annual collection, the per-period rule matches the proportional
                ' variant.
                If uma_sincuenta > mCONCEPT("21").Total And mCONCEPT("21").Total > 0 Then
                    mCONCEPT("EX21").Total = mCONCEPT("21").Total
                    mCONCEPT("PGR1").Total += (mCONCEPT("21").Total - uma_sincuenta)
                    mCONCEPT("21").Exento = mCONCEPT("21").Total
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                Else
                    mCONCEPT("EX21").Total = uma_sincuenta
                    mCONCEPT("21").Exento = uma_sincuenta
                    mCONCEPT("21").Gravado = (mCONCEPT("21").Total - mCONCEPT("21").Exento)
                End If
            End If
            mCONCEPT("EXEN").Total += mCONCEPT("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium from a prior fiscal year, concept 21A. A captured Cap1 is paid as a fixed
    ''' amount and is fully taxable.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPT("21A").Capturado Then
                mCONCEPT("21A").Total = mCONCEPT("21A").Cap1
            End If
            mCONCEPT("PGR1").Total += mCONCEPT("21A").Total
            mCONCEPT("21A").Exento = 0
            mCONCEPT("21A").Gravado = (mCONCEPT("21A").Total - mCONCEPT("21A").Exento)
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus, concept 22. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total
    ''' whether or not the concept is captured. If all three are zero, Total keeps its prior value.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPT("22").Cap1 <> 0 Then
                mCONCEPT("22").Total = mCONCEPT("22").Cap1
            ElseIf mCONCEPT("22").Cap2 <> 0 Then
                mCONCEPT("22").Total = mCONCEPT("22").Cap2
            ElseIf mCONCEPT("22").Cap3 <> 0 Then
                mCONCEPT("22").Total = mCONCEPT("22").Cap3
            End If
            mCONCEPT("PGR1").Total += mCONCEPT("22").Total
            mCONCEPT("22").Exento = 0
            mCONCEPT("22").Gravado = (mCONCEPT("22").Total - mCONCEPT("22").Exento)
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 23 pays a captured Cap1 as a fixed, fully taxable amount.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPT("23").Capturado Then mCONCEPT("23").Total = mCONCEPT("23").Cap1
            mCONCEPT("PGR1").Total += mCONCEPT("23").Total
            mCONCEPT("23").Exento = 0
            mCONCEPT("23").Gravado = (mCONCEPT("23").Total - mCONCEPT("23").Exento)
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction for an earlier overpayment. Cap1 is negated, so 250 becomes a Total and Gravado of
    ''' -250. It is not added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPT("24").Capturado Then
                mCONCEPT("24").Total = mCONCEPT("24").Cap1 * -1
            End If
            mCONCEPT("24").Exento = 0
            mCONCEPT("24").Gravado = (mCONCEPT("24").Total - mCONCEPT("24").Exento)
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incentive, concept 25. It uses the same first-nonzero rule over Cap1, Cap2 and Cap3 as
    ''' concept 22.
    ''' </summary>
    Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPT("25").Cap1 <> 0 Then
                mCONCEPT("25").Total = mCONCEPT("25").Cap1
            ElseIf mCONCEPT("25").Cap2 <> 0 Then
                mCONCEPT("25").Total = mCONCEPT("25").Cap2
            ElseIf mCONCEPT("25").Cap3 <> 0 Then
                mCONCEPT("25").Total = mCONCEPT("25").Cap3
            End If
            mCONCEPT("PGR1").Total += mCONCEPT("25").Total
            mCONCEPT("25").Exento = 0
            mCONCEPT("25").Gravado = (mCONCEPT("25").Total - mCONCEPT("25").Exento)
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent aid, concept 27. A captured Cap1 amount is prorated by the days actually worked in the
    ''' period.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(periodo.FechaInicial), (Month(periodo.FechaInicial)))
            Dim dias_laborados As Double
            ' Worked days are the days from DVIG, DVAC, SEPD and DPEND, minus the days in DIASF,
            ' DIASP and DIASS.
            dias_laborados = (mCONCEPT("DVIG").Total + mCONCEPT("DVAC").Total + mCONCEPT("SEPD").Total + mCONCEPT("DPEND").Total)
            dias_laborados -= (mCONCEPT("DIASF").Total + mCONCEPT("DIASP").Total + mCONCEPT("DIASS").Total)
            If mCONCEPT("27").Capturado Then

                ' Company "008" divides by a fixed 30, factor category C by 15, and everything
                ' else by the real days in the month. For example, 3000 over 15 days with 12
                ' worked gives 2400, while 3000 in a 31-day month with 28 worked gives about
                ' 2709.68.
                If empleado.ClaveCompania.Trim = "008" Then
                    mCONCEPT("27").Total = mCONCEPT("27").Cap1 / 30 * dias_laborados
                Else
                    If empleado.CategoriaFactor.Trim = "C" Then
                        mCONCEPT("27").Total = mCONCEPT("27").Cap1 / 15 * dias_laborados
                    Else
                        mCONCEPT("27").Total = mCONCEPT("27").Cap1 / dias_mes * dias_laborados

                    End If
                End If

            End If
            ' Added to PGR1 even when not captured, using whatever Total concept 27 already holds.
            mCONCEPT("PGR1").Total += mCONCEPT("27").Total
            mCONCEPT("27").Exento = 0
            mCONCEPT("27").Gravado = (mCONCEPT("27").Total - mCONCEPT("27").Exento)
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
