' Partial class methods that compute single payroll concepts for one worker and period. Each reads
' and writes entries of a concept collection keyed by code, setting Total and splitting it into
' Exento and Gravado. For concept 21, the entry method either prices captured values directly or
' uses the company key, CategoriaFactor and gPARAMS02.TipoPrimaVacacional to pick the
' proportional, anniversary or captured variant. Those variants cap the exempt part at fifteen
' times GetSalarioMinimo_, less the yearly accumulated EX21 when an annual collection is passed,
' and add EX21 into EXEN. Most other concepts copy or prorate a captured amount, mark it fully
' taxable and add it to the running PGR1 total, so concepts read here (20, 20A, the day counts)
' must be computed first.
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_CALCULO
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Entry point for concept 21. When it is captured, Total comes from the first nonzero of Cap1
    ''' (days priced at SueldoDiario with f_pvaca as a percentage) or Cap2 (an amount), and the
    ''' split is done here. Otherwise the method delegates: company 003 goes to the anniversary
    ''' variant only with CategoriaFactor C, so other 003 categories leave concept 21 untouched.
    ''' Other companies follow TipoPrimaVacacional, where any value but P, A or C does nothing.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Any exception is shown in a message box and swallowed, and the function returns Nothing
        ' in every case, so callers rely only on the updated concept entries.
        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            ' Exempt cap for this call: fifteen times what GetSalarioMinimo_ returns for this
            ' worker and period, so a value of 200 gives a cap of 3000.
            Dim dblsalariominimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15

            If vCONCEPTOS("21").Capturado Then

                If vCONCEPTOS("21").Cap1 <> 0 Then
                    ' Example: Cap1 of 12, SueldoDiario 500 and f_pvaca 25 give 12 × 500 × 0.25 =
                    ' 1500.
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                ElseIf vCONCEPTOS("21").Cap2 <> 0 Then
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap2
                Else
                    vCONCEPTOS("21").Total = 0
                End If

                ' A zero total skips the split, leaving EX21, Exento and Gravado as they were;
                ' unlike the variants, this captured path does not add EX21 into EXEN.
                If vCONCEPTOS("21").Total <> 0 Then
                    ' Below the cap the whole total is exempt and Gravado becomes zero; at or
                    ' above it exactly the cap is exempt. With a cap of 3000, a total of 1500 is
                    ' fully exempt, while 4000 splits into 3000 exempt and 1000 taxable.
                    If dblsalariominimo > vCONCEPTOS("21").Total Then
                        vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                        vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblsalariominimo)
                        vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                        vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                    Else
                        vCONCEPTOS("EX21").Total = dblsalariominimo
                        vCONCEPTOS("21").Exento = dblsalariominimo
                        vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' ClaveCompania and CategoriaFactor are trimmed before comparison, so padded
                ' values still match.
                If vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOS_ANUALES)
                End If
                If vTRABAJADOR.ClaveCompania.Trim <> "003" Then
                    ' The three TipoPrimaVacacional values map one-to-one to the proportional,
                    ' anniversary and captured variants, each called with the same four arguments.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOS_ANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOS_ANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOS_ANUALES)
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant that derives concept 21 from the totals of concepts 20 and 20A, so those must
    ''' already be calculated, then splits it against the cap, using the yearly accumulated
    ''' exemption when an annual collection is passed.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            '---------------------------------------------
            'OBTIENE UN SALARIO MINMO DE LA PLANTA SELECCIONADA
            'PARA LA FECHA DEL ULTIMO DIA DEL PERIODO ACTUAL



            Dim dblsalariominimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15

            If vCONCEPTOS("21").Capturado Then

                If vCONCEPTOS("21").Cap1 <> 0 Then
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                ElseIf vCONCEPTOS("21").Cap2 <> 0 Then
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap2
                ElseIf vCONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to the 20 plus 20A totals: with 20 at 4000, 20A
                    ' at 0 and Cap3 of 25, Total is 1000.
                    vCONCEPTOS("21").Total = (vCONCEPTOS("20").Total + vCONCEPTOS("20A").Total) * (vCONCEPTOS("21").Cap3 / 100)
                Else
                    vCONCEPTOS("21").Total = 0
                End If

            Else

                ' Without capture the percentage is f_pvaca, and Cap1 is overwritten with the
                ' summed Cap1 of concepts 20 and 20A.
                vCONCEPTOS("21").Total = (vCONCEPTOS("20").Total + vCONCEPTOS("20A").Total) * (vTRABAJADOR.f_pvaca / 100)
                vCONCEPTOS("21").Cap1 = vCONCEPTOS("20").Cap1 + vCONCEPTOS("20A").Cap1
            End If



            '------------------------------------------------------------

            If vCONCEPTOS_ANUALES IsNot Nothing Then

                ' Only AcumuladoAnual of the annual EX21 entry is read; it is subtracted from the
                ' cap to find what remains exempt.
                Dim vCONANUAL As CLS_CONCEPTO = vCONCEPTOS_ANUALES("EX21")

                Dim dblANUAL As Double

                ' At year start (IsAnioInicio) the full cap is available; later periods get only
                ' the cap minus AcumuladoAnual. Example: cap 3000 and accumulated 1000 leave 2000.
                If vPERIODO.IsAnioInicio Then
                    dblANUAL = dblsalariominimo
                Else
                    'Si es diferente de Enero
                    If dblsalariominimo.ToString = vCONANUAL.AcumuladoAnual.ToString Then
                        dblANUAL = 0
                    Else
                        dblANUAL = dblsalariominimo - vCONANUAL.AcumuladoAnual
                    End If
                End If

                If dblANUAL < 0 Then
                    dblANUAL = 0
                End If

                ' Three outcomes: a remaining cap above the total makes it all exempt; a positive
                ' remaining cap no larger than the total is exempt, with the excess taxable and
                ' also added to PGR1; no remaining cap records a fixed 0.01 as exempt and taxes
                ' the whole total. With 2000 remaining, a total of 2500 gives 2000 exempt and 500
                ' taxable.
                If dblANUAL > vCONCEPTOS("21").Total Then

                    vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                ElseIf dblANUAL > 0 Then

                    vCONCEPTOS("EX21").Total = dblANUAL
                    vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblANUAL)
                    vCONCEPTOS("21").Exento = dblANUAL
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                Else

                    vCONCEPTOS("EX21").Total = 0.01
                    vCONCEPTOS("21").Exento = 0.01
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total

                End If



            Else
                '-----------------------------------------------------------
                If dblsalariominimo > vCONCEPTOS("21").Total Then
                    ' Without an annual collection no accumulated exemption is considered, and a
                    ' total under the full cap is wholly exempt.
                    vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                    vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblsalariominimo)
                    vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                Else
                    ' At or above the full cap, exactly the cap is exempt and the rest is taxable.
                    vCONCEPTOS("EX21").Total = dblsalariominimo
                    vCONCEPTOS("21").Exento = dblsalariominimo
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                End If
            End If

            ' EXEN accumulates with +=, so running this variant twice in one calculation adds the
            ' exemption twice.
            vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant: computes concept 21 only when the frequency setting enables this period
    ''' and its date range contains the worker's anniversary in the Ejercicio year. Otherwise
    ''' concept 21 keeps its prior Total and only the EXEN accumulation runs. Company 003 with
    ''' CategoriaFactor S is sent to the proportional variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Stays False unless Frecuencia_PrimaVac is PA, or is IM or FM with the period flagged as
        ' first or last of its month; any other setting means nothing is calculated.
        Dim vBOL_CALCULAR As Boolean = False

        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            Dim fechaInicio As Date
            Dim fechaFin As Date
            Dim fechaLimite As String


            If vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.CategoriaFactor = "S" Then

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOS_ANUALES)

            Else

                Dim dblsalariominimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15

                ' FechaIngreso equal to Nothing means the default Date value, in which case
                ' FechaAlta becomes the reference date.
                Dim fecha_temp As Date = IIf(vTRABAJADOR.FechaIngreso = Nothing, vTRABAJADOR.FechaAlta, vTRABAJADOR.FechaIngreso)

                ' In a non-leap period year, a reference date on 29 February moves back one day,
                ' so the day/month text built below parses as a valid date in that year.
                If vPERIODO.IsBisiesto = False Then
                    If fecha_temp.Day.ToString = "29" And fecha_temp.Month.ToString = "2" Then
                        fecha_temp = fecha_temp.AddDays(-1)
                    End If
                End If

                ' The anniversary is rebuilt as day/month/Ejercicio text and later parsed with
                ' CDate, which follows the current culture's date order. A reference date on day D
                ' of month M gives D/M/Ejercicio.
                fechaLimite = fecha_temp.Day.ToString & "/" & fecha_temp.Month.ToString & "/" & vPERIODO.Ejercicio.ToString.Trim

                ' PA uses the period's own start and end dates and switches calculation on.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fechaInicio = vPERIODO.FechaInicial
                    fechaFin = vPERIODO.FechaFinal
                    vBOL_CALCULAR = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' IM and FM span the whole accumulation month, from day 1 to Dias_Mes of
                    ' MesAcumula in Ejercicio. They calculate only in the first (IM) or last (FM)
                    ' period of that month.
                    fechaInicio = CDate("1/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    fechaFin = CDate(vPERIODO.Dias_Mes & "/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    If vPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        vBOL_CALCULAR = True
                    End If
                    If vPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        vBOL_CALCULAR = True
                    End If
                End If



                Dim dblDIAS_VAC As Integer = vTRABAJADOR.f_vaca
                Dim dblFACTOR_PRIMA As Integer = vTRABAJADOR.f_pvaca

                ' All conditions must hold: calculation is enabled, the reference date is strictly
                ' before the range start, and the anniversary lies inside the range, inclusive at
                ' both ends.
                If vBOL_CALCULAR And fecha_temp < fechaInicio And fechaInicio <= CDate(fechaLimite) And fechaFin >= CDate(fechaLimite) Then


                    Dim dblANIO As Double = Math.Truncate(DateDiff(DateInterval.Day, fecha_temp, vPERIODO.FechaInicial.AddMonths(-2)) / 365)
                    dblANIO += 1

                    ' Total is f_vaca days priced at SueldoDiario with f_pvaca as a percentage,
                    ' both first held in Integer variables. Example: 12 days at 500 with 25 gives
                    ' 1500, and Cap1 records the 12.
                    vCONCEPTOS("21").Total = dblDIAS_VAC * vTRABAJADOR.SueldoDiario * (dblFACTOR_PRIMA / 100)

                    vCONCEPTOS("21").Cap1 = dblDIAS_VAC

                    ' For company 009 the amount becomes a daily rate over 365 days, kept in Cap3
                    ' (1500 gives about 4.11), and is multiplied by IntDias. IntDias is zero when
                    ' the period ends before the anniversary in the current calendar year
                    ' (Date.Now.Year), which zeroes the total.
                    If vTRABAJADOR.ClaveCompania.Trim = "009" Then

                        vCONCEPTOS("21").Cap3 = (vCONCEPTOS("21").Total) / 365

                        Dim Dtmd As DateTime = CDate("16/01/2014")

                        Dim dia_temp As Integer = DateDiff(DateInterval.Day, Dtmd, CDate(fecha_temp.Day & "/" & fecha_temp.Month & "/" & Date.Now.Year))

                        Dim fechafin_Temp As Date = CDate(vPERIODO.FechaFinal)


                        Dim IntDias As Integer
                        '---CAlcula dias transcurridos
                        If fechafin_Temp >= CDate(fecha_temp.Day & "/" & fecha_temp.Month & "/" & Date.Now.Year) Then
                            IntDias = dia_temp
                        Else
                            IntDias = 0
                        End If

                        vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap3 * IntDias

                    End If

                    ' Same remaining-cap logic as the proportional variant, except that the text
                    ' comparison trims both sides and the partially exempt case does not add the
                    ' excess to PGR1.
                    If vCONCEPTOS_ANUALES IsNot Nothing Then
                        Dim vCONANUAL As CLS_CONCEPTO = vCONCEPTOS_ANUALES("EX21")

                        Dim dblANUAL As Double

                        If vPERIODO.IsAnioInicio Then
                            dblANUAL = dblsalariominimo
                        Else
                            'Si es diferente de Enero
                            If dblsalariominimo.ToString.Trim = vCONANUAL.AcumuladoAnual.ToString.Trim Then
                                dblANUAL = 0
                            Else
                                dblANUAL = dblsalariominimo - vCONANUAL.AcumuladoAnual
                            End If
                        End If

                        If dblANUAL < 0 Then
                            dblANUAL = 0
                        End If

                        ' With 2000 remaining, a total of 1500 is all exempt, while a total of
                        ' 2500 gives 2000 exempt and 500 taxable.
                        If dblANUAL > vCONCEPTOS("21").Total Then

                            vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                            vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                        ElseIf dblANUAL > 0 Then

                            vCONCEPTOS("EX21").Total = dblANUAL
                            vCONCEPTOS("21").Exento = dblANUAL
                            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                        ElseIf dblANUAL = 0 Then

                            ' With no remaining cap, a fixed 0.01 is recorded as exempt and
                            ' subtracted from the taxable part.
                            vCONCEPTOS("EX21").Total = 0.01
                            vCONCEPTOS("21").Exento = 0.01
                            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                        End If


                    Else

                        ' Without an annual collection the full cap applies to this period alone,
                        ' as in the entry point.
                        If dblsalariominimo > vCONCEPTOS("21").Total Then
                            vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                            vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblsalariominimo)
                            vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                        Else

                            vCONCEPTOS("EX21").Total = dblsalariominimo
                            vCONCEPTOS("21").Exento = dblsalariominimo
                            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                        End If

                    End If

                End If


                ' Runs even when nothing was calculated, adding whatever EX21 already holds to
                ' EXEN.
                vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured variant: prices concept 21 from Cap1 days at SueldoDiario with f_pvaca, which is
    ''' first written into Cap2, or else takes Cap3 as the amount; an uncaptured entry keeps its
    ''' existing Total. The exempt split follows the proportional variant, without its text
    ''' comparison or 0.01 case.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim dblsalariominimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15

            If vCONCEPTOS("21").Capturado Then

                If vCONCEPTOS("21").Cap1 <> 0 Then
                    vCONCEPTOS("21").Cap2 = vTRABAJADOR.f_pvaca
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vCONCEPTOS("21").Cap2 / 100)
                Else
                    ' When Cap1 is zero, Cap3 becomes the total even if it is also zero.
                    vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap3
                End If

            End If


            '------------------------------------------------------------

            If vCONCEPTOS_ANUALES IsNot Nothing Then

                Dim vCONANUAL As CLS_CONCEPTO = vCONCEPTOS_ANUALES("EX21")

                Dim dblANUAL As Double

                ' The remaining cap is the full cap at year start, otherwise the cap minus
                ' AcumuladoAnual, clamped at zero below.
                If vPERIODO.IsAnioInicio Then
                    dblANUAL = dblsalariominimo
                Else
                    'Si es diferente de Enero

                    dblANUAL = dblsalariominimo - vCONANUAL.AcumuladoAnual
                End If

                If dblANUAL < 0 Then
                    dblANUAL = 0
                End If

                ' With no remaining cap the else branch records zero exemption and adds the whole
                ' total to PGR1; a remaining cap of 0 and a total of 1500 give 1500 taxable.
                If dblANUAL > vCONCEPTOS("21").Total Then

                    vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                Else
                    vCONCEPTOS("EX21").Total = dblANUAL
                    vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblANUAL)
                    vCONCEPTOS("21").Exento = dblANUAL
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                End If

            Else


                ' Without annual data the full cap applies to this period: under it everything is
                ' exempt, otherwise the cap is exempt and the rest taxable.
                If dblsalariominimo > vCONCEPTOS("21").Total Then
                    vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
                    vCONCEPTOS("PGR1").Total += (vCONCEPTOS("21").Total - dblsalariominimo)
                    vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
                Else

                    vCONCEPTOS("EX21").Total = dblsalariominimo
                    vCONCEPTOS("21").Exento = dblsalariominimo
                    vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento

                End If

            End If

            vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21A takes Cap1 when captured, otherwise its existing Total stands; either way it is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If vCONCEPTOS("21A").Capturado Then
                vCONCEPTOS("21A").Total = vCONCEPTOS("21A").Cap1
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("21A").Total

            vCONCEPTOS("21A").Exento = 0
            vCONCEPTOS("21A").Gravado = vCONCEPTOS("21A").Total - vCONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 22 ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3, keeping its
    ''' existing Total if all are zero. Example: Cap1 0 and Cap2 800 give 800.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vCONCEPTOS("22").Cap1 <> 0 Then
                vCONCEPTOS("22").Total = vCONCEPTOS("22").Cap1
            ElseIf vCONCEPTOS("22").Cap2 <> 0 Then
                vCONCEPTOS("22").Total = vCONCEPTOS("22").Cap2
            ElseIf vCONCEPTOS("22").Cap3 <> 0 Then
                vCONCEPTOS("22").Total = vCONCEPTOS("22").Cap3
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("22").Total

            vCONCEPTOS("22").Exento = 0
            vCONCEPTOS("22").Gravado = vCONCEPTOS("22").Total - vCONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 copies Cap1 when captured, is wholly taxable and is added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vCONCEPTOS("23").Capturado Then
                vCONCEPTOS("23").Total = vCONCEPTOS("23").Cap1
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("23").Total

            vCONCEPTOS("23").Exento = 0
            vCONCEPTOS("23").Gravado = vCONCEPTOS("23").Total - vCONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 stores Cap1 negated, so a captured 300 becomes -300. It is not added to PGR1, and
    ''' Gravado carries the negative amount.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vCONCEPTOS("24").Capturado Then
                vCONCEPTOS("24").Total = vCONCEPTOS("24").Cap1 * (-1)
            End If

            vCONCEPTOS("24").Exento = 0
            vCONCEPTOS("24").Gravado = vCONCEPTOS("24").Total - vCONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero choice as concept 22, applied to concept 25, with the result wholly
    ''' taxable and added to PGR1.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vCONCEPTOS("25").Cap1 <> 0 Then
                vCONCEPTOS("25").Total = vCONCEPTOS("25").Cap1
            ElseIf vCONCEPTOS("25").Cap2 <> 0 Then
                vCONCEPTOS("25").Total = vCONCEPTOS("25").Cap2
            ElseIf vCONCEPTOS("25").Cap3 <> 0 Then
                vCONCEPTOS("25").Total = vCONCEPTOS("25").Cap3
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("25").Total

            vCONCEPTOS("25").Exento = 0
            vCONCEPTOS("25").Gravado = vCONCEPTOS("25").Total - vCONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Prorates Cap1 of concept 27 over a day count built from other concepts' totals, so those day
    ''' concepts must already be computed; an uncaptured entry keeps its Total and still adds it to
    ''' PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Days in the month of the period's start date, the divisor used when neither the
            ' company nor the category rule applies.
            Dim IntDiasMes As Integer = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

            ' Payable days are DVIG, DVAC, SEPD and DPEND summed, minus DIASF, DIASP and DIASS;
            ' for example 15 + 0 + 0 + 0 − 2 = 13.
            Dim dblTOTAL_DIAS As Double = vCONCEPTOS("DVIG").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total

            'RESTA LOS DÍAS FALTAS
            dblTOTAL_DIAS -= vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASS").Total


            If vCONCEPTOS("27").Capturado Then

                ' The divisor is 30 for company 008, then 15 for category C, else the real month
                ' length. Cap1 of 3000 over 13 days gives 1300 with 30, 2600 with 15, and about
                ' 1258.06 with a 31-day month.
                If vTRABAJADOR.ClaveCompania.Trim = "008" Then
                    vCONCEPTOS("27").Total = (vCONCEPTOS("27").Cap1 / 30) * dblTOTAL_DIAS

                ElseIf vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    vCONCEPTOS("27").Total = (vCONCEPTOS("27").Cap1 / 15) * dblTOTAL_DIAS
                Else
                    vCONCEPTOS("27").Total = (vCONCEPTOS("27").Cap1 / IntDiasMes) * dblTOTAL_DIAS
                End If


            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("27").Total

            vCONCEPTOS("27").Exento = 0
            vCONCEPTOS("27").Gravado = vCONCEPTOS("27").Total - vCONCEPTOS("27").Exento


        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Concept 27B copies Cap1 when captured; an uncaptured entry keeps its previous Total,
            ' which is still added to PGR1.
            If vCONCEPTOS("27B").Capturado Then
                vCONCEPTOS("27B").Total = vCONCEPTOS("27B").Cap1
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("27B").Total

            vCONCEPTOS("27B").Exento = 0
            vCONCEPTOS("27B").Gravado = vCONCEPTOS("27B").Total - vCONCEPTOS("27B").Exento


        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            ' Resetting first means an uncaptured 27D contributes zero to PGR1 rather than any
            ' earlier value.
            vCONCEPTOS("27D").Total = 0

            If vCONCEPTOS("27D").Capturado Then
                vCONCEPTOS("27D").Total = vCONCEPTOS("27D").Cap1
            End If

            vCONCEPTOS("PGR1").Total += vCONCEPTOS("27D").Total

            vCONCEPTOS("27D").Exento = 0
            vCONCEPTOS("27D").Gravado = vCONCEPTOS("27D").Total - vCONCEPTOS("27D").Exento


        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

End Class
