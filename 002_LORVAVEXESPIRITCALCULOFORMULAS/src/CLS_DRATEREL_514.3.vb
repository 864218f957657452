' Computes vacation pay, vacation premium and several other earnings for one worker and period,
' all by reading and writing entries of one shared concept collection keyed by code. Each method
' takes captured inputs (Capturado, Cap1 to Cap3) or derived day counts, sets a concept's Total,
' then splits it into Exento and Gravado; many also add into the running totals PGR1 and EXEN.
' p_21_PRIMA_VACACIONAL_ picks a proportional, anniversary or captured premium method from the
' company key and the TipoPrimaVacacional parameter. Order matters: the proportional premium reads
' the 20 and 20A totals, and p_20A sets concept 21 as captured, which steers later premium calls
' into their captured branches.
Imports LORVAVEX.ESPIRIT_CALCULO_DLL

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Every method here is a Function with no return type and no Return, so it yields Nothing;
        ' any exception is shown in a message box and swallowed, and values already written to the
        ' collection before the failure stay in place.
        Try
            With mCONCEPTOS
                'Se obtiene un monto por vacaciones para los trabajadores percibe un salario inconstante
                If .Item("20").Capturado Then
                    ' A captured day count takes priority; Cap1 of 6 days with SueldoDiario 500
                    ' gives Total 3000, and the same days are copied into DVAC Cap1. With Cap1 at
                    ' zero, Cap2 is taken as a ready amount.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    ' When nothing was captured, the days come from the DVAC total; a DVAC total
                    ' of zero or less leaves 20 with whatever Total it already held.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If

                ' PGR1 is a running total shared by several methods, so it gains the vacation
                ' amount on every call, including an uncaptured one that kept an earlier Total.
                .Item("PGR1").Total += .Item("20").Total

                'TOTALES
                .Item("20").Exento = 0
                ' Vacation pay is treated as fully taxable: Exento is forced to zero, so Gravado
                ' equals Total.
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function  'end_function_VACACIONES

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Proportional vacation pay: the worker's yearly vacation days, looked up by worker type
        ' and seniority, are spread over the days paid in this period.
        Dim dRows() As DataRow
        Dim nDias As Integer
        Dim nPrima As Double
        Dim idX As Double
        Dim nAntig As Integer
        Dim idxAnt As Integer
        Dim nDiasMes As Integer
        Dim idxFA As Integer

        Try
            With mCONCEPTOS
                ' Number of days in the month the period starts in; only the value 31 matters
                ' below.
                nDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                idxAnt = 0
                ' Adds one extra paid day only when all hold: a 31-day month, a period category
                ' starting with Q, the month-end period, a worker type starting with C, and the
                ' PagoConfianza flag; e.g. the second half of a 31-day month then pays 16 days of
                ' proportion instead of 15.
                If nDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    idxAnt = 1
                End If

                ' DateDiff by year counts calendar-year boundaries crossed, not full years, so a
                ' hire in December with a period ending the next January already gives 1, and
                ' adding 1 makes nAntig 2.
                nAntig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' The filter is built by concatenation, with worker type and seniority compared as
                ' text; when no row matches, nDias, nPrima and idX all stay zero and the
                ' proportion below is zero.
                dRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntig & "'")

                nDias = 0
                nPrima = 0
                idX = 0
                If dRows.Length > 0 Then
                    nDias = dRows(0).Item("dias_vacaciones")
                    nPrima = dRows(0).Item("porcentaje_prima")
                    ' Share of a year's vacation days earned per day worked; 12 days gives 12 /
                    ' 365 ≈ 0.032877.
                    idX = nDias / 365
                End If

                ' Marking 21 as captured with Cap1 set to this fraction sends the next
                ' p_21_PRIMA_VACACIONAL_ call into its captured branch, where Cap1 is multiplied
                ' by salary and percentage; 0.032877 × 500 × 25 / 100 ≈ 4.11.
                .Item("21").Cap1 = idX
                .Item("21").Capturado = True

                .Item("20A").Cap1 = idX
                ' Example: idX 0.032877, DNOM 15, DPEND 0 and idxAnt 1 give 16 days, and with
                ' SueldoDiario 500 the Total is 0.032877 × 16 × 500 ≈ 263.01.
                .Item("20A").Total = idX * (.Item("DNOM").Total + .Item("DPEND").Total + idxAnt) * mTRABAJADOR.SueldoDiario

                .Item("20A").Exento = 0
                ' Like concept 20, the proportional pay has no exempt part.
                .Item("20A").Gravado = .Item("20A").Total

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function  'end_function_VACACIONES

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim idTopeExen As Double
        Dim idUMA As Double

        Try
            With mCONCEPTOS
                ' Exemption cap for the premium: fifteen daily UMA values when the concept is
                ' flagged Exento_UMA, otherwise fifteen daily minimum wages; a daily value of 100
                ' gives 1500.
                idUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    'Va primero porque la prima vacacional se obtiene mediante una formula
                    If .Item("21").Cap1 <> 0 Then
                        ' Captured days times daily salary times the worker's premium percentage;
                        ' 6 days × 500 × 25 / 100 = 750. Cap2, when Cap1 is zero, is used as a
                        ' ready amount, and with both zero the premium is zero.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If


                    .Item("EX21").Total = 0
                    ' A zero premium leaves EX21 at zero and does not touch Exento or Gravado.
                    ' With cap 1500, a premium of 750 is fully exempt; a premium of 2000 exempts
                    ' 1500 and leaves 500 taxable.
                    If .Item("21").Total <> 0 Then
                        'Prima Vacacional
                        If idUMA > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - idUMA
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = idUMA
                            .Item("21").Exento = idUMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else

                    ' Company 003 workers with category factor C always use the anniversary
                    ' method; other 003 workers get no calculation here, so concept 21 keeps its
                    ' prior values.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        ' For every other company the global parameter picks the method: P
                        ' proportional, A anniversary, C captured; any other value computes
                        ' nothing.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If

                End If

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function  'end_function_p_21_PRIMA_VACACIONAL_

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim idTopeExen As Double
        Dim dRows() As DataRow
        Dim idDiasTot As Double
        Dim eCONAC As CLS_CONCEPTO
        Dim idUMA As Double
        Dim idPrimaAcumAnual As Double

        Try
            With mCONCEPTOS

                ' Same fifteen-unit exemption cap as in p_21_PRIMA_VACACIONAL_.
                idUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                'Si no tiene valor capturado y si lo esta calculando
                'la prima vacacional se calcula aqui...
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the vacation pay already computed in
                        ' this period; (3000 + 263.01) × 25 / 100 ≈ 815.75. This needs
                        ' p_20_VACACIONES_ and p_20A_VacacionesProporcionNom to have run first.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    '-----------------------------------------------------------------------------
                    '09/Dic/09
                    'Prima vacacional= (importe de vacaciones+monto ene caso de no haberlas tomado)*% que corresponda al trabajador segun su antiguedad en la empresa
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    ' Records the combined basis of the premium: the vacation days from 20 plus
                    ' the proportional fraction from 20A.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                'se le asigna el valor de la prima vacacional
                If mCONCEPTOSANUALES IsNot Nothing Then
                    ' With yearly accumulations available, the cap is applied per year: the
                    ' exemption already granted this year in EX21 is subtracted from the cap.
                    eCONAC = mCONCEPTOSANUALES.Item("EX21")
                    'se revisa si es el primer periodo anual del trabajador sino
                    'se le resta el acumulado del o los periodos anteriores
                    If mPERIODO.IsAnioInicio Then
                        ' The first period of the year gets the whole cap, regardless of any
                        ' accumulated value.
                        idPrimaAcumAnual = idUMA
                    Else
                        ' Equal cap and accumulation, compared as text, give exactly zero
                        ' remaining; otherwise the difference is used, e.g. 1500 − 1200 = 300.
                        If idUMA.ToString = eCONAC.AcumuladoAnual.ToString Then
                            idPrimaAcumAnual = 0
                        Else
                            idPrimaAcumAnual = idUMA - eCONAC.AcumuladoAnual
                        End If
                    End If



                    ' Once the yearly cap is used up the remaining exemption is held at zero
                    ' rather than going negative.
                    If idPrimaAcumAnual < 0 Then
                        idPrimaAcumAnual = 0
                    End If

                    ' Example with 300 remaining: a premium of 815.75 exempts 300 and taxes
                    ' 515.75; a premium of 250 is fully exempt.
                    If idPrimaAcumAnual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        'extrae la prima vacacional de una a la prima vac mensualizada'
                        If idPrimaAcumAnual > 0 Then
                            .Item("EX21").Total = idPrimaAcumAnual
                            .Item("21").Exento = idPrimaAcumAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                Else
                    '-----------------
                    If idUMA > .Item("21").Total And .Item("21").Total > 0 Then
                        ' Without yearly data the cap is applied to this period alone; only a
                        ' premium strictly between zero and the cap is fully exempt, while a zero
                        ' premium or one at or above the cap takes the second branch, where Exento
                        ' is set to the full cap.
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - idUMA
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = idUMA
                        .Item("21").Exento = idUMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN gains this period's exempt premium on each call, so running this method
                ' twice for one calculation counts the exemption twice.
                .Item("EXEN").Total += .Item("EX21").Total

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function  'end_function_p_21_PRIMA_VACACIONAL_PROPORCIONAAL_

    'RESUELTO
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim idTopeExen As Double
        Dim dRows() As DataRow
        Dim idDiasTot As Double
        Dim eCONAC As CLS_CONCEPTO
        Dim idUMA As Double
        Dim idPrimaAcumAnual As Double
        Dim dFechaGeneracion As Date
        Dim PrimaAnterior As Double
        Dim cexpcalcpv As Integer
        Dim nDiasPromedio As Double
        Dim sFechaQuinquena As String
        Dim dFechaI As Date
        Dim dFechaF As Date
        Dim lEnRango As Boolean = False

        Try
            With mCONCEPTOS

                ' Company 003 workers with category factor S are handed to the proportional
                ' method, which does its own EXEN accumulation, so the EXEN step at the end of
                ' this method is skipped for them.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    ' Same fifteen-unit exemption cap as the other premium methods.
                    idUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    'Por Aniversario Y Se debe de generar en la base de datos una nomina que contenga el concepto 20A, en el mes anterior a la fecha de aniversario dejando capturados los días para el cálculo
                    'Generar nóimina con el concepto 20A,MES ANTERIOR.Dejar capturados los días
                    ' en el mes de Aniversario se calcula el promedio'
                    'si el trabajador no tuvo incapacidades se le considera por todos los dias'
                    'Si tuvo sd nD'PV= ((sd*365)*15.2%)/di 
                    'PV= NPD *($sd*365*15.2%/di)
                    'DiasTrabajados:15 (son los dias con los que se hace el calculo)
                    dFechaGeneracion = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    ' The anniversary is the entry date, or the hire date when no entry date is
                    ' set. A 29 February anniversary is moved to 28 February in a non-leap period
                    ' so the date built next exists.
                    If Not mPERIODO.IsBisiesto Then
                        If dFechaGeneracion.Day.ToString = "29" And dFechaGeneracion.Month.ToString = "2" Then
                            dFechaGeneracion = dFechaGeneracion.AddDays(-1)
                        End If
                    End If
                    ' Anniversary in the period's fiscal year, written day/month/year; CDate
                    ' parses it using the current culture, so the comparisons below rely on a
                    ' day-first date format.
                    sFechaQuinquena = dFechaGeneracion.Day.ToString & "/" & dFechaGeneracion.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    'Solo se le haran valer estos cambios los dBOs de **ier y Editorial a Partir del periodo de 2014 
                    'en adelante quedaria asi la mecanica de calculo
                    '#2014
                    'Por Aniversario Y Se debe de generar en la base de datos una nomina que contenga el concepto 20A, en el mes anterior a la fecha de aniversario
                    'dejando capturados los días para el cálculo
                    'Generar nóimina con el concepto 20A,MES ANTERIOR.Dejar capturados los días
                    ' en el mes de Aniversario se calcula el promedio'
                    'si el trabajador no tuvo incapacidades se le considera por todos los dias'
                    'Si tuvo sd nD'PV= ((sd*365)*15.2%)/di 
                    'PV= NPD *($sd*365*15.2%/di)
                    'DiasTrabajados:15 (son los dias con los que se hace el calculo)
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        ' Frequency PA: the window is the period itself and always counts as in
                        ' range.
                        dFechaI = mPERIODO.FechaInicial
                        dFechaF = mPERIODO.FechaFinal
                        lEnRango = True
                    End If
                    ' Frequencies IM and FM use the whole accumulation month as the window, but IM
                    ' only in the month's first period and FM only in its last, so the premium is
                    ' paid once in the month.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        dFechaI = "1/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio)
                        ' Dias_Mes supplies the last day of the accumulation month; with 30 and
                        ' month 4 the window ends on day 30 of April.
                        dFechaF = CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio)
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            lEnRango = True
                        End If
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            lEnRango = True
                        End If
                    End If

                    ' Premium days come from f_vaca and the percentage from f_pvaca, both held as
                    ' Integer, so a fractional percentage would be rounded on assignment.
                    Dim nDPV As Integer
                    Dim nPPV As Integer
                    nDPV = mTRABAJADOR.f_vaca
                    nPPV = mTRABAJADOR.f_pvaca

                    'Se agrego ultima condicion para calcular la pv solo si  la fechaGeneracion se encuentra dentro
                    ' de la quincena que se esta calculando. ya que para el testigoICG se estaba calculando la prima
                    ' dos veces'
                    If lEnRango And dFechaGeneracion < dFechaI And dFechaI <= CDate(sFechaQuinquena) And dFechaF >= CDate(sFechaQuinquena) Then
                        ' This block runs only when the window applies, the worker joined before
                        ' the window starts, and this year's anniversary falls inside the window;
                        ' with a PA period from day 1 to day 15 and an anniversary on day 10 it
                        ' runs, while an anniversary on day 20 leaves the premium untouched.
                        nDiasPromedio = DateDiff(DateInterval.Day, dFechaGeneracion, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                        nDiasPromedio = Decimal.Truncate(nDiasPromedio)
                        nDiasPromedio = nDiasPromedio + 1

                        ' Full yearly premium paid at the anniversary; 12 days × 500 × 25 / 100 =
                        ' 1500.
                        .Item("21").Total = nDPV * mTRABAJADOR.SueldoDiario * (nPPV / 100)
                        .Item("21").Cap1 = nDPV
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            ' For company 009 the yearly premium is turned into a daily share and
                            ' multiplied by a day count; 1500 / 365 × 100 days ≈ 410.96, and at
                            ' 365 days the full 1500 is restored.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            ' The day count runs from a fixed start date to this year's
                            ' anniversary. And-ing it with the Boolean turns True into all bits
                            ' set and False into zero, so the count is kept only when the period
                            ' ends on or after the anniversary; otherwise the Total becomes zero.
                            cexpcalcpv = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(mPERIODO.Ejercicio, dFechaGeneracion.Month, dFechaGeneracion.Day)) And mPERIODO.FechaFinal >= New Date(mPERIODO.Ejercicio, dFechaGeneracion.Month, dFechaGeneracion.Day)
                            If cexpcalcpv > 365 Then cexpcalcpv = 365
                            .Item("21").Total = .Item("21").Cap3 * cexpcalcpv
                        End If


                        If mCONCEPTOSANUALES IsNot Nothing Then
                            eCONAC = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                ' Yearly exemption remaining, worked the same way as in the
                                ' proportional method: full cap in the first period of the year,
                                ' otherwise cap minus the accumulated EX21, and zero when they are
                                ' equal as text.
                                PrimaAnterior = idUMA
                            Else
                                If idUMA.ToString.Trim = eCONAC.AcumuladoAnual.ToString.Trim Then
                                    PrimaAnterior = 0
                                Else
                                    PrimaAnterior = idUMA - eCONAC.AcumuladoAnual
                                End If
                            End If

                            If PrimaAnterior < 0 Then
                                PrimaAnterior = 0
                            End If

                            ' After the clamp above the remaining value is never negative, so
                            ' these three branches cover every case: fully exempt, exempt up to
                            ' the remainder, or fully taxable.
                            If PrimaAnterior > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf PrimaAnterior > 0 Then
                                .Item("EX21").Total = PrimaAnterior
                                .Item("21").Exento = PrimaAnterior
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf PrimaAnterior = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            '------------------------
                            If .Item("21").Total > idUMA Then
                                ' Without yearly data, the part above the cap is taxable and is
                                ' also added to PGR1; 2000 against a 1500 cap exempts 1500, taxes
                                ' 500 and raises PGR1 by 500. A premium equal to the cap is fully
                                ' exempt.
                                .Item("EX21").Total = idUMA
                                .Item("PGR1").Total += .Item("21").Total - idUMA
                                .Item("21").Exento = idUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' Runs whether or not the anniversary window matched, so it adds whatever EX21
                    ' currently holds.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function  'end_function_p_21_PRIMA_VACACIONAL_ANIVERSARIO_

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim idTopeExen As Double
        Dim dRows() As DataRow
        Dim idDiasTot As Double
        Dim eCONAC As CLS_CONCEPTO
        Dim idUMA As Double
        Dim idPrimaAcumAnual As Double

        Try
            With mCONCEPTOS
                ' Same fifteen-unit exemption cap as the other premium methods.
                idUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                'CAPTURADA
                'Se obtiene un monto por prima vacacional
                If .Item("21").Capturado Then
                    'Va primero porque la prima vacacional se obtiene mediante una formula
                    If .Item("21").Cap1 <> 0 Then
                        ' When days are captured, Cap2 is overwritten with the worker's premium
                        ' percentage before use, so a value typed into Cap2 is lost; without
                        ' captured days Cap3 is the ready amount. When 21 was not captured at all,
                        ' its earlier Total is kept.
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If mCONCEPTOSANUALES IsNot Nothing Then
                    eCONAC = mCONCEPTOSANUALES.Item("EX21")
                    'se revisa si es el primer periodo anual del trabajador sino
                    'se le resta el acumulado del o los periodos anteriores
                    If mPERIODO.IsAnioInicio Then
                        idPrimaAcumAnual = idUMA
                    Else
                        ' Unlike the other premium methods there is no text-equality check; the
                        ' accumulation is subtracted directly and a negative result is clamped to
                        ' zero below.
                        idPrimaAcumAnual = idUMA - eCONAC.AcumuladoAnual
                    End If

                    If idPrimaAcumAnual < 0 Then
                        idPrimaAcumAnual = 0
                    End If


                    ' Same split as the proportional method; with 300 remaining, 815.75 exempts
                    ' 300 and taxes 515.75.
                    If idPrimaAcumAnual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If idPrimaAcumAnual > 0 Then
                            .Item("EX21").Total = idPrimaAcumAnual
                            .Item("21").Exento = idPrimaAcumAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                Else
                    '-----------------
                    If idUMA > .Item("21").Total And .Item("21").Total > 0 Then
                        ' Only a premium strictly between zero and the cap is fully exempt; a zero
                        ' premium or one at or above the cap takes the second branch, where Exento
                        ' is set to the full cap.
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - idUMA
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = idUMA
                        .Item("21").Exento = idUMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds this call's exempt premium into the EXEN running total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function  'end_function_p_21_PRIMA_VACACIONAL_CAPTURADA_

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Va primero porque la prima vacacional Ej. Ant. se obtiene mediante una formula
                If .Item("21A").Capturado Then
                    'CAPTURADA / Se obtiene un monto por prima vac. Ej. Ant.
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                ' PGR1 receives the Total whether or not it was captured this time, so an
                ' uncaptured call adds the concept's existing Total.
                .Item("PGR1").Total += .Item("21A").Total
                'TOTALES
                .Item("21A").Exento = 0
                ' Fully taxable: no exempt part.
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function  'end_function_p_21A_P_VACACION_EJER_ANT_


    'PASADO A DOs--------------------------------------------------------------
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The first nonzero capture wins, in order Cap1, Cap2, Cap3; the Capturado flag is
                ' not checked, and with all three zero the Total keeps its previous value.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' Added to PGR1 and treated as fully taxable.
                .Item("PGR1").Total += .Item("22").Total

                'TOTALES
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function  'end_function_PREMIOxPRODUCTIVIDAD

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Only a captured amount sets the Total; otherwise the existing Total is still
                ' added to PGR1.
                If .Item("23").Capturado Then
                    'Se obtiene un monto por Gratificacion 10 mayo
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total

                'TOTALES
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With 'end_with_mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function  'end_function_GRATIFICACION_10_MAYO_

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Va primero porque la nomina se obtiene mediante una formula
                If .Item("24").Capturado Then
                    'Se obtiene un monto por el Descuento por Pago en Exceso (Quincena de Fin de Mes)
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If

                'TOTALES
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With 'end_with_mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function  'end_function_DESCUENTO_PAGO_EN_EXCESO

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same precedence as the productivity premium: the first nonzero of Cap1, Cap2,
                ' Cap3, with no Capturado check.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                ' Added to PGR1 and treated as fully taxable.
                .Item("PGR1").Total += .Item("25").Total

                'TOTALES
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With 'end_with_mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function  'end_function_INCENTIVO_

    'PASADO A DOs--------------------------------------------------------------
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nDiasMes As Integer
        Dim nDias As Double

        Try
            With mCONCEPTOS

                ' Calendar days of the month the period starts in, used as the divisor in the
                ' default case.
                nDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Paid days are the valid, vacation, SEPD and pending days minus the DIASF, DIASP
                ' and DIASS days; 15 + 0 + 0 + 0 − 2 gives 13.
                nDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                nDias -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                If .Item("27").Capturado Then
                    ' The captured Cap1 is a rate that is prorated by paid days: company 008
                    ' divides it over 30 days (3000 / 30 × 13 = 1300), category C over 15 days,
                    ' and all others over the real days of the month (3100 / 31 × 13 = 1300).
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * nDias
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * nDias
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / nDiasMes) * nDias
                        End If
                    End If
                End If

                ' The rent help is added to PGR1, whether or not it was captured this time.
                .Item("PGR1").Total += .Item("27").Total

                'TOTALES
                .Item("27").Exento = 0
                ' Fully taxable: no exempt part.
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With 'end_with_mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function  'end_function_AYUDA_RENTA_

End Class 'end_class_CLS_DRATEREL_514
