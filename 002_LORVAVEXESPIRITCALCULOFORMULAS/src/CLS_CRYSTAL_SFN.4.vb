' Computes several earning concepts of a payroll run. Each method reads captured inputs
' (Capturado, Cap1 to Cap3) from the period's concept collection, writes the concept's Total and
' splits it into Exento and Gravado. Several methods add their amount to the PGR1 accumulator, and
' the concept 21 variants add their exemption to EXEN. p_21_PRIMA_VACACIONAL_ prices captured
' concept 21 values itself, or dispatches by company key and the global TipoPrimaVacacional
' setting to the proportional, anniversary or captured variants. Those variants cap the exemption
' at 15 daily UMA or minimum-wage units, less what the annual collection has already exempted. The
' proportional variant reads the totals of concepts 20 and 20A, so those must be computed first,
' and p_20A itself marks concept 21 as captured. Every method shows exceptions in a message box
' and returns no value.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT

Imports MINETRALOGIC
Imports MINETRACORE

Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

#Region "00 - SUELDO"
    ''' <summary>
    ''' Prices concept 20 at the worker's daily salary. Captured days in Cap1 come first, then a
    ''' captured amount in Cap2, and otherwise the days already in DVAC.Total. If nothing is
    ''' captured and DVAC is zero, Total keeps whatever it held. Example: Cap1 = 6 and SueldoDiario
    ''' = 500 give a Total of 3000, all of it taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' Nested With blocks resolve .Item against the innermost one, so every .Item here
                ' belongs to the period concept collection. The worker is always reached through
                ' mTRABAJADOR explicitly.
                With mCONCEPTOS

                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Records the days used as the concept's quantity, as the captured
                            ' path does with Cap1.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The full amount counts toward PGR1, and with a zero exemption Gravado equals
                    ' Total.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            ' Errors are only shown to the user; concepts updated before the failure keep their
            ' new values and the method still returns normally.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        Finally
        End Try

    End Function


    'nuevo calculo 
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Accrues concept 20A for the days of this payroll. The seniority row for the worker type
        ' gives yearly vacation days, which are spread over 365 days and applied to the paid days
        ' DNOM plus DPEND (plus ajuste) at the daily salary. The same daily fraction is also
        ' stored as a captured quantity of concept 21.
        Dim dr() As DataRow
        Dim Pprima As Double
        Dim ant As Integer
        Dim ajuste As Integer
        Dim dias As Integer
        Dim vaca As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'ejercicio bisiesto
                        Dim DIAS_del_MES_en_Cuestion = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' ajuste adds one paid day only when all of these hold: the period's first
                        ' month has 31 days, the period category starts with "Q", the period is
                        ' the month's last, the worker type starts with "C", and the global
                        ' PagoConfianza flag is on. Any other case adds nothing.
                        ajuste = 0

                        If DIAS_del_MES_en_Cuestion = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            ajuste = 1
                        End If

                        ' DateDiff with "yyyy" counts calendar-year boundaries crossed, not
                        ' completed years, and the + 1 counts the current year. A hire in December
                        ' and a period ending the following January give 1 + 1 = 2.
                        ant = DateDiff("yyyy", mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        'busqueda de factores
                        dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ant & "'")

                        ' Without a matching row every factor stays zero, so 20A becomes 0 and
                        ' concept 21 gets a captured quantity of 0.
                        dias = 0 : Pprima = 0 : vaca = 0
                        If dr.Length > 0 Then

                            dias = dr(0).Item("dias_vacaciones")
                            Pprima = dr(0).Item("porcentaje_prima")

                            ' In VB the / operator always divides in floating point, so integer
                            ' days are not truncated: 12 days give 12 / 365 ≈ 0.032877 days earned
                            ' per day worked.
                            vaca = dias / 365


                        End If

                        ' Marking concept 21 as captured with this fraction changes a later
                        ' p_21_PRIMA_VACACIONAL_ on the same collection. That method then prices
                        ' the premium as Cap1 × SueldoDiario × f_pvaca / 100 instead of
                        ' dispatching to a variant.
                        .Item("21").Cap1 = vaca
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = vaca
                        ' Example: 12 yearly days, DNOM = 15, DPEND = 0, ajuste = 1 and
                        ' SueldoDiario = 500 give 0.032877 × 16 × 500 ≈ 263.01.
                        .Item("20A").Total = vaca * (.Item("DNOM").Total + .Item("DPEND").Total + ajuste) * mTRABAJADOR.SueldoDiario


                        ' The whole accrual is taxable; unlike concept 20, it is not added to
                        ' PGR1.
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for concept 21. Captured input is priced here: Cap1 days × daily salary × the
    ''' worker's percentage f_pvaca, else the fixed Cap2 amount, else zero. Uncaptured input is
    ''' delegated. Company key "003" goes to the anniversary variant only for category factor "C".
    ''' Other companies follow TipoPrimaVacacional "P", "A" or "C", and any other value leaves
    ''' concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        ' The innermost With is mCONCEPTOS, so .Item never reads the annual
                        ' collection here, even though an enclosing With opens it.
                        With mCONCEPTOS

                            ' The exemption cap is 15 daily units: UMA when the concept is flagged
                            ' Exento_UMA, the minimum wage otherwise. With UMA_Diario = 100 the
                            ' cap is 1500. IIf evaluates both products before choosing one.
                            Dim EXEN_PRIMA_VACACIONAL As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            If .Item("21").Capturado = True Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' Example: Cap1 = 12 days, SueldoDiario = 500 and f_pvaca = 25
                                    ' give 12 × 500 × 0.25 = 1500.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                Else
                                    If .Item("21").Cap2 <> 0 Then
                                        .Item("21").Total = .Item("21").Cap2
                                    Else
                                        .Item("21").Total = 0
                                    End If
                                End If

                                .Item("EX21").Total = 0

                                ' This captured path ignores the annual exempt accumulation. The
                                ' exemption is the whole total when the total is below the cap,
                                ' and exactly the cap otherwise, with the rest taxable. A zero
                                ' total leaves EX21 at 0 and Exento and Gravado as they were.
                                If .Item("21").Total <> 0 Then
                                    If EXEN_PRIMA_VACACIONAL > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total

                                        .Item("PGR1").Total += .Item("21").Total - EXEN_PRIMA_VACACIONAL

                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        ' Example: a total of 3000 against a cap of 1500 gives
                                        ' Exento 1500, Gravado 1500 and EX21 1500.
                                        .Item("EX21").Total = EXEN_PRIMA_VACACIONAL

                                        .Item("21").Exento = EXEN_PRIMA_VACACIONAL
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            Else

                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    'aniversario
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If

                                ' Company "003" never reaches the TipoPrimaVacacional dispatch;
                                ' its workers without category factor "C" get no premium
                                ' calculated here.
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        'PROPORCIONAL
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        'aniversario
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Applies the f_pvaca percentage to the amounts already computed for concepts 20 and 20A, so
    ''' those must run first on the same collection. Captured input overrides this in the order Cap1
    ''' days, Cap2 amount, Cap3 percentage of 20 + 20A. The exemption is then limited by what the
    ''' annual collection already exempted, and the exempt part is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim EX21 As CLS_CONCEPTO
                            Dim EXEN_PRIMA_VACACIONAL As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim EXENTO As Double


                            If .Item("21").Capturado = True Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                Else
                                    If .Item("21").Cap2 <> 0 Then
                                        .Item("21").Total = .Item("21").Cap2
                                    Else
                                        If .Item("21").Cap3 <> 0 Then
                                            ' Cap3 is a percentage: 20 = 3000, 20A = 263.01 and
                                            ' Cap3 = 25 give (3000 + 263.01) × 0.25 ≈ 815.75.
                                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                        Else
                                            .Item("21").Total = 0
                                        End If
                                    End If
                                End If

                            Else
                                ' Example: 20 = 3000, 20A ≈ 263.01 and f_pvaca = 25 give a premium
                                ' of about 815.75. Cap1 becomes the sum of both concepts' day
                                ' quantities.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            ' With an annual collection, the cap shrinks by the exemption already
                            ' granted in the year. Without one, the per-period rule in the Else
                            ' branch applies the full cap.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                EX21 = mCONCEPTOSANUALES.Item("EX21")

                                ' The first period of the year starts with the full cap, whatever
                                ' has been accumulated.
                                If mPERIODO.IsAnioInicio Then
                                    EXENTO = EXEN_PRIMA_VACACIONAL
                                Else
                                    ' Equality is tested on the printed forms of both doubles, so
                                    ' an accumulation that prints the same as the cap counts as
                                    ' the cap fully used.
                                    If (EXEN_PRIMA_VACACIONAL.ToString = EX21.AcumuladoAnual.ToString) Then
                                        EXENTO = 0
                                    Else
                                        ' Example: a cap of 1500 with 900 already exempted leaves
                                        ' 600, and a total of 815.75 then splits into Exento 600
                                        ' and Gravado 215.75. An accumulation above the cap gives
                                        ' a negative value, which the next line clamps to zero.
                                        EXENTO = EXEN_PRIMA_VACACIONAL - EX21.AcumuladoAnual
                                    End If
                                End If

                                If EXENTO < 0 Then EXENTO = 0

                                If EXENTO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If EXENTO > 0 Then
                                        .Item("EX21").Total = EXENTO

                                        .Item("21").Exento = EXENTO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0

                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                ' Without annual data the exemption is the whole total when the
                                ' total is positive and below the cap. Otherwise the exemption is
                                ' the full cap, and Gravado is the total minus the cap.
                                If EXEN_PRIMA_VACACIONAL > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("PGR1").Total += .Item("21").Total - EXEN_PRIMA_VACACIONAL

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = EXEN_PRIMA_VACACIONAL

                                    .Item("21").Exento = EXEN_PRIMA_VACACIONAL
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' EXEN receives the exempt part once per call, so calling this twice
                            ' for one period counts it twice.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Pays f_vaca days at the daily salary times the f_pvaca percentage, but only in the payroll
    ''' whose window contains this year's anniversary of the hire date. Company "003" workers with
    ''' category factor "S" are priced by the proportional variant instead. The exemption follows
    ''' the same annual-cap rule as the proportional variant. EX21 is added to EXEN on every call
    ''' that is not redirected.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim EX21 As CLS_CONCEPTO
            Dim FECHA_ALTA As Date
            Dim DIAS_ANIVERSARIO As Double
            Dim DIAS_ANIVERS As Integer = 0
            Dim ANIV_ANT As Integer = 0
            Dim IMPORTE As Double
            Dim dr() As DataRow
            Dim EXEN_PRIMA_VACACIONAL As Double
            Dim CADENA_ANIVERSARIO As String
            Dim PERIODO_ALTA As Date
            Dim FIN_PERIODO As Date
            Dim condicion_proporcional As Boolean = False
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            'CONDICIONES ESPECIALES
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            Else

                                ' Same 15-unit cap as the other variants, read from concept 21 of
                                ' the period collection.
                                EXEN_PRIMA_VACACIONAL = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                ' #12:00:00 AM# is the default Date value, so a worker with no
                                ' FechaIngreso falls back to FechaAlta.
                                FECHA_ALTA = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                                If mPERIODO.IsBisiesto = False Then

                                    ' In a non-leap period, a hire on 29 February is moved to 28
                                    ' February so the anniversary built below is a real date.
                                    If FECHA_ALTA.Day.ToString = "29" And FECHA_ALTA.Month.ToString = "2" Then
                                        FECHA_ALTA = FECHA_ALTA.AddDays(-1)
                                    End If

                                End If

                                ' The anniversary is built as day/month/year text for the period's
                                ' fiscal year. Later comparisons convert it implicitly, so it is
                                ' parsed under the current culture's date format.
                                CADENA_ANIVERSARIO = FECHA_ALTA.Day.ToString & "/" & FECHA_ALTA.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim


                                ' Chooses the pay window. "PA" uses the period's own dates and
                                ' always qualifies. "IM" and "FM" use the whole accumulation
                                ' month, but qualify only in the month's first or last period
                                ' respectively. Any other setting leaves condicion_proporcional
                                ' False, and no premium is computed.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then ' aniversario
                                    'quiere decir que se realiza despues de que termine la catorcena
                                    PERIODO_ALTA = mPERIODO.FechaInicial
                                    FIN_PERIODO = mPERIODO.FechaFinal
                                    condicion_proporcional = True
                                End If

                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then 'mayo
                                    'quiere decir que termina el mes y se paga en el mes de aniversario
                                    'periodo alta se coloca el primer dia del mes en que se va a pagar
                                    PERIODO_ALTA = ("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                    ' Dias_Mes supplies the month's last day, so the window covers
                                    ' all of MesAcumula.
                                    FIN_PERIODO = (mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                        condicion_proporcional = True
                                    End If

                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                        condicion_proporcional = True

                                    End If

                                End If

                                ' f_vaca supplies the number of days paid, and f_pvaca the premium
                                ' percentage.
                                DIAS_ANIVERS = mTRABAJADOR.f_vaca
                                ANIV_ANT = mTRABAJADOR.f_pvaca

                                ' The premium is paid only when the hire date precedes the window
                                ' start and the anniversary falls inside the window, both ends
                                ' inclusive. Otherwise concept 21 keeps its prior values.
                                If condicion_proporcional = True Then
                                    If FECHA_ALTA < PERIODO_ALTA Then
                                        If PERIODO_ALTA <= CADENA_ANIVERSARIO Then
                                            If FIN_PERIODO >= CADENA_ANIVERSARIO Then


                                                'CALCULO DE ANIVERSARIO
                                                DIAS_ANIVERSARIO = DateDiff(DateInterval.Day, FECHA_ALTA, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                                DIAS_ANIVERSARIO = Decimal.Truncate(DIAS_ANIVERSARIO)
                                                DIAS_ANIVERSARIO += 1

                                                ''TERMINA CALCULO DE ANIVERSARIO

                                                .Item("21").Total = DIAS_ANIVERS * mTRABAJADOR.SueldoDiario * (ANIV_ANT / 100)
                                                ' Example: f_vaca = 12, SueldoDiario = 500 and
                                                ' f_pvaca = 25 give 12 × 500 × 25 / 100 = 1500. Cap1
                                                ' records the 12 days.
                                                .Item("21").Cap1 = (DIAS_ANIVERS)


                                                ' For company key "009", Cap3 holds the amount's
                                                ' per-day share, Total / 365, and Total becomes that
                                                ' share multiplied by dif.
                                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                                    .Item("21").Cap3 = .Item("21").Total / 365
                                                    Dim dif As Integer = (DateDiff("d", CDate("16/01/2014"), CDate(FECHA_ALTA.Day.ToString & "/" & FECHA_ALTA.Month.ToString & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(FECHA_ALTA.Day.ToString & "/" & FECHA_ALTA.Month.ToString & "/" & DateTime.Now.Year)))
                                                    .Item("21").Total = .Item("21").Cap3 * dif
                                                End If

                                                ' With annual history, the exemption is the cap
                                                ' minus what EX21 accumulated this year, or the full
                                                ' cap in the first period of the year. It is clamped
                                                ' at zero and never exceeds the premium itself.
                                                If Not mCONCEPTOSANUALES Is Nothing Then
                                                    EX21 = mCONCEPTOSANUALES.Item("EX21")

                                                    If mPERIODO.IsAnioInicio Then
                                                        IMPORTE = EXEN_PRIMA_VACACIONAL
                                                    Else
                                                        ' As in the proportional variant, matching printed
                                                        ' values count the cap as already used.
                                                        If EXEN_PRIMA_VACACIONAL.ToString.Trim = EX21.AcumuladoAnual.ToString.Trim Then '  CAMPO ACUMULADO ANUAL EN 0
                                                            IMPORTE = 0
                                                        Else
                                                            IMPORTE = EXEN_PRIMA_VACACIONAL - EX21.AcumuladoAnual
                                                        End If
                                                    End If

                                                    If IMPORTE < 0 Then IMPORTE = 0

                                                    If IMPORTE > .Item("21").Total Then
                                                        .Item("EX21").Total = .Item("21").Total

                                                        .Item("21").Exento = .Item("21").Total
                                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                                    Else
                                                        If IMPORTE > 0 Then
                                                            .Item("EX21").Total = IMPORTE

                                                            .Item("21").Exento = IMPORTE
                                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                                        ElseIf IMPORTE = 0 Then
                                                            .Item("EX21").Total = 0

                                                            .Item("21").Exento = 0
                                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                                        End If

                                                    End If
                                                Else
                                                    ' Without annual data, a premium above the cap is
                                                    ' split into the cap as exempt and the excess as
                                                    ' taxable, and the excess is also added to PGR1. A
                                                    ' premium at or below the cap is fully exempt.
                                                    If .Item("21").Total > EXEN_PRIMA_VACACIONAL And .Item("21").Total > 0 Then
                                                        .Item("EX21").Total = EXEN_PRIMA_VACACIONAL

                                                        .Item("PGR1").Total += .Item("21").Total - EXEN_PRIMA_VACACIONAL

                                                        .Item("21").Exento = EXEN_PRIMA_VACACIONAL
                                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                                    Else
                                                        .Item("EX21").Total = .Item("21").Total

                                                        .Item("21").Exento = .Item("21").Total
                                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Runs even when the window checks failed, adding whatever EX21
                                ' currently holds in the period collection.
                                .Item("EXEN").Total += .Item("EX21").Total

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Takes concept 21 entirely from captured input: Cap1 days at the daily salary and the
    ''' worker's f_pvaca percent, or else the fixed amount in Cap3. When the concept is not
    ''' captured, its Total is left as it is and only the exemption split runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim EX21 As CLS_CONCEPTO
                            Dim EXEN_PRIMA_VACACIONAL As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim EXENTO As Double

                            If .Item("21").Capturado = True Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with f_pvaca, so the stored percentage
                                    ' matches the one used in the amount.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                EX21 = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    EXENTO = EXEN_PRIMA_VACACIONAL
                                Else
                                    ' Unlike the other variants there is no printed-value equality
                                    ' test here: the remaining exemption is simply the cap minus
                                    ' the accumulated amount, clamped at zero on the next line.
                                    EXENTO = EXEN_PRIMA_VACACIONAL - EX21.AcumuladoAnual
                                End If

                                If EXENTO < 0 Then EXENTO = 0

                                If EXENTO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If EXENTO > 0 Then
                                        .Item("EX21").Total = EXENTO

                                        .Item("21").Exento = EXENTO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0

                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If
                            Else
                                ' Same per-period fallback as the proportional variant when no
                                ' annual collection is passed.
                                If EXEN_PRIMA_VACACIONAL > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("PGR1").Total += .Item("21").Total - EXEN_PRIMA_VACACIONAL

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = EXEN_PRIMA_VACACIONAL

                                    .Item("21").Exento = EXEN_PRIMA_VACACIONAL
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' EX21 is added to EXEN once per call.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept 21A: a captured Cap1 amount becomes the total. Without capture the existing total is
    ''' reused. Either way it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept 22: the first nonzero of Cap1, Cap2 and Cap3 becomes Total, whatever Capturado says.
    ''' Cap1 = 0, Cap2 = 800 and Cap3 = 500 give 800. When all three are zero, Total keeps its prior
    ''' value. The amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept 23: a captured Cap1 amount becomes the total, which is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept 24 is stored negated: Cap1 = 200 gives Total −200 and Gravado −200. Unlike its
    ''' neighbours it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept 25 uses the same first-nonzero rule over Cap1, Cap2 and Cap3 as concept 22,
    ''' including keeping the prior total when all three are zero. It is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Prorates the captured amount Cap1 of concept 27 to the days counted in the period. The
    ''' divisor is 30 for company key "008", 15 for category factor "C", and otherwise the number of
    ''' days in the period's first month.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim TOTAL_DIAS As Double
                        'SI ES BISIESTO
                        Dim DIAS_del_MES_en_Cuestion = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Counts DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and DIASS, so all
                        ' seven concepts must already be filled in.
                        TOTAL_DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        TOTAL_DIAS = TOTAL_DIAS - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                        ' Example: DVIG = 15 and DIASF = 2 give 13 days. Then Cap1 = 3000 gives
                        ' 3000 / 15 × 13 = 2600 for category "C", and 3000 / 31 × 13 ≈ 1258.06 for
                        ' others in a 31-day month.
                        If .Item("27").Capturado = True Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = .Item("27").Cap1 / 30 * TOTAL_DIAS
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("27").Total = .Item("27").Cap1 / 15 * TOTAL_DIAS
                                Else
                                    .Item("27").Total = .Item("27").Cap1 / DIAS_del_MES_en_Cuestion * TOTAL_DIAS
                                End If
                            End If
                        End If

                        ' Captured or not, the current total is added to PGR1 and is fully
                        ' taxable.
                        .Item("PGR1").Total += .Item("27").Total

                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        Finally
        End Try

    End Function
#End Region

End Class
