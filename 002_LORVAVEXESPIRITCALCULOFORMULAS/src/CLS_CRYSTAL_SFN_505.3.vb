' Computes vacation-related earnings and several fixed-amount earnings and deductions for a
' payroll calculation, each routine reading and writing entries of a concept collection keyed by
' code strings such as "20", "21", "PGR1", "EX21" and "EXEN". Every routine receives the worker,
' the period and the concept collection, fills its concept's Total from captured values (Cap1 to
' Cap3) or from worker data, then splits Total into Exento and Gravado. The premium entry point
' p_21_PRIMA_VACACIONAL_ chooses the proportional, anniversary or captured variant from the
' company key and gPARAMS02.TipoPrimaVacacional. Those variants cap the exempt part at fifteen
' daily UMA or minimum-wage values, less what the annual collection already holds in EX21. Because
' several routines add to the shared PGR1 and EXEN totals, each should run once per calculation,
' and 20 and 20A must be computed before the proportional premium reads them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO


#Region "PERCEPCIONES"
    ''' <summary>
    ''' Vacation pay. When captured, Cap1 holds days, which are paid at SueldoDiario and copied to
    ''' DVAC; otherwise Cap2 holds a flat amount. When not captured, the day count comes from DVAC.
    ''' Example: Cap1 = 6 and SueldoDiario = 400 give Total 2400. Returns nothing: all output is
    ''' written into the concept entries, and errors are shown in a message box, not rethrown.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("20").Capturado = True Then
                        ' A zero Cap1 means an amount, not a day count, was captured.
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Uncaptured with no DVAC days, Total keeps whatever value it already
                        ' held.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' Adds to the running PGR1 total, so calling this twice in one calculation
                    ' counts the pay twice.
                    .Item("PGR1").Total += .Item("20").Total

                    'DETERMINACION DE EXENTOS
                    .Item("20").Exento = 0
                    ' Exento is forced to zero, so the whole amount is taxable.
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation accrual for the period: looks up yearly vacation days by worker type
    ''' and seniority, turns them into a per-day fraction and pays that fraction for the DNOM and
    ''' DPEND days, plus one extra day in the case below. It also stores the same fraction in
    ''' concept 21's Cap1 and marks 21 as captured, which sends the premium routines into their
    ''' captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc = mTRABAJADOR
                Dim mPERIODOC = mPERIODO

                ' Days in the month where the period starts; a value of 31 is one condition for
                ' the extra day.
                Dim dias_feb As Integer = Date.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
                Dim bc_inci13 As Integer = 0
                ' The extra day (bc_inci13 = 1) is counted only when the month has 31 days, the
                ' period category starts with "Q", the period ends the month, the worker type
                ' starts with "C" and gPARAMS02.PagoConfianza is set. All five conditions must
                ' hold.
                If dias_feb = 31 And Mid(mPERIODOC.Categoria, 1, 1) = "Q" And mPERIODOC.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    bc_inci13 = 1
                End If

                ' Seniority key used in the lookup below.
                Dim anios As Integer
                ' Completed years plus one: a hire in December with a period ending the next
                ' January looks up antiguedad 1.
                anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' These stay zero when no table row matches, and 20A then comes out as zero.
                Dim dias_vac_de As Integer = 0
                Dim perc_vac_de As Double = 0
                Dim dias_vac_de_dia As Double = 0
                ' Filters the integration table by worker type and seniority. Single quotes in the
                ' type are doubled so the DataTable filter expression stays well formed. Only the
                ' first matching row is used.
                Dim drTABLA() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & anios & "'")

                If drTABLA.Length > 0 Then
                    dias_vac_de = drTABLA(0).Item("dias_vacaciones")
                    perc_vac_de = drTABLA(0).Item("porcentaje_prima")
                    ' Yearly days spread over 365. For example, 12 days give about 0.0329 per day.
                    dias_vac_de_dia = dias_vac_de / 365
                End If

                ' Concept 21 is flagged captured with the daily fraction as its day count, so a
                ' later premium run prices it from Cap1.
                .Item("21").Cap1 = dias_vac_de_dia
                .Item("21").Capturado = True

                .Item("20A").Cap1 = dias_vac_de_dia

                ' Example: a fraction of 12/365, 15 DNOM days, no DPEND, no extra day and
                ' SueldoDiario 365 give 12/365 × 15 × 365 = 180.
                .Item("20A").Total = dias_vac_de_dia * (.Item("DNOM").Total + .Item("DPEND").Total + bc_inci13) * mTRABAJADOR.SueldoDiario
                ' The accrual has no exempt part, and unlike concept 20 it is not added to PGR1
                ' here.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium. A captured 21 is priced and split here directly;
    ''' otherwise the work is delegated by company key and premium type. mCONCEPTOSANUALES may be
    ''' Nothing, in which case the variants use a per-call cap instead of the yearly one.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRABAJADORC = mTRABAJADOR
                Dim mPERIODOC = mPERIODO
                Dim mCONCEPTOSANUALESC = mCONCEPTOSANUALES

                Dim ValorUMAS As Double
                ' Exemption cap: fifteen daily UMA values when Exento_UMA is set, otherwise
                ' fifteen daily minimum wages. Example: a daily value of 100 gives a cap of 1500.
                ' IIf evaluates both operands before choosing one.
                ValorUMAS = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Days × daily salary × premium percentage. Example: 6 days, salary 400
                        ' and f_pvaca 25 give 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADORC.SueldoDiario * (mTRABAJADORC.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                    ' EX21 is reset first, so it holds only this call's exempt amount.
                    .Item("EX21").Total = 0
                    ' A zero total leaves Exento and Gravado as they were.
                    If .Item("21").Total <> 0 Then
                        ' Below the cap the whole premium is exempt. At or above it, exactly the
                        ' cap is exempt and the rest is taxable. Example: with a cap of 1500,
                        ' Total 2000 gives Exento 1500 and Gravado 500.
                        If ValorUMAS > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total) - ValorUMAS
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = ValorUMAS
                            .Item("21").Exento = ValorUMAS
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else

                    ' Company "003" with CategoriaFactor "C" always uses the anniversary rule,
                    ' whatever TipoPrimaVacacional says. Other "003" categories reach no variant
                    ' from here.
                    If mTRABAJADORC.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADORC, mPERIODOC, mCONCEPTOS, mCONCEPTOSANUALESC)
                    End If

                    If mTRABAJADORC.ClaveCompania.Trim() <> "003" Then

                        ' "P" is proportional, "A" is anniversary and "C" is captured. Any other
                        ' value computes nothing. This branch itself adds nothing to EXEN; the
                        ' variants do that.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORC, mPERIODOC, mCONCEPTOS, mCONCEPTOSANUALESC)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADORC, mPERIODOC, mCONCEPTOS, mCONCEPTOSANUALESC)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORC, mPERIODOC, mCONCEPTOS, mCONCEPTOSANUALESC)
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: a percentage of the vacation pay in concepts 20 and 20A, whose exempt
    ''' part is limited by the yearly cap left over from earlier periods. It reads 20 and 20A, so
    ''' those must already be computed for the period.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRABAJADORC = mTRABAJADOR
                Dim mPERIODOC = mPERIODO
                Dim mCONCEPTOSANUALESC = mCONCEPTOSANUALES

                Dim PERMIOEXENTO As CLS_CONCEPTO
                Dim MaxExentoAnual As Double

                Dim ValorUMAS As Double
                ValorUMAS = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' For captured values the precedence is: Cap1 as days, then Cap2 as a flat amount,
                ' then Cap3 as a percentage of 20 plus 20A. If all three are zero, Total is zero.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADORC.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else

                            If .Item("21").Cap3 <> 0 Then
                                ' Example: 20 + 20A = 2400 and Cap3 = 25 give 600.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If

                        End If
                    End If
                Else
                    ' When not captured, the premium is f_pvaca percent of the vacation pay, and
                    ' Cap1 records the combined day count of 20 and 20A.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADORC.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, the exempt room is what remains of the yearly cap
                ' after the EX21 amount already accumulated this year.
                If mCONCEPTOSANUALESC IsNot Nothing Then
                    PERMIOEXENTO = mCONCEPTOSANUALESC.Item("EX21")
                    ' The first period of the year starts from the full cap and ignores any
                    ' accumulated value.
                    If mPERIODOC.IsAnioInicio = True Then
                        MaxExentoAnual = ValorUMAS
                    Else
                        ' Compares the two amounts through their text forms. Identical text means
                        ' the yearly cap is used up.
                        If ValorUMAS.ToString = PERMIOEXENTO.AcumuladoAnual.ToString Then
                            MaxExentoAnual = 0
                        Else
                            ' Example: a cap of 1500 with 900 already accumulated leaves 600 of
                            ' exempt room.
                            MaxExentoAnual = ValorUMAS - PERMIOEXENTO.AcumuladoAnual
                        End If
                    End If
                    ' Accumulation past the cap would make the room negative, so it is clamped at
                    ' zero.
                    If MaxExentoAnual < 0 Then MaxExentoAnual = 0

                    ' Room larger than the premium exempts all of it; otherwise the room, possibly
                    ' zero, is exempt and the rest is taxable. Example: room 600 and Total 1000
                    ' give Exento 600 and Gravado 400.
                    If MaxExentoAnual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If MaxExentoAnual > 0 Then
                            .Item("EX21").Total = MaxExentoAnual
                            .Item("21").Exento = MaxExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                Else
                    ' Without an annual collection, only the per-call cap is applied.
                    If ValorUMAS > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total) - ValorUMAS
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = ValorUMAS
                        .Item("21").Exento = ValorUMAS
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EX21 is added to the running EXEN total, so repeating the call counts it again.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays the full yearly premium days in the period whose window contains
    ''' the worker's anniversary in the fiscal year, then applies the same yearly exemption cap as
    ''' the proportional variant. Company "003" with CategoriaFactor "S" is handed to the
    ''' proportional routine instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORC = mTRABAJADOR
                Dim mPERIODOC = mPERIODO
                Dim mCONCEPTOSANUALESC = mCONCEPTOSANUALES

                Dim Ant_Anios As Double = 0

                Dim MaxExentoAnual As Double
                Dim PERMIOEXENTO As CLS_CONCEPTO
                Dim FECHA_A As Date

                Dim dias_vac As Integer
                Dim Perc_vac As Integer
                Dim ValorUMAS As Double

                Dim Actividad As Date

                Dim Fecha_IM As Date
                Dim Fecha_FM As Date
                Dim IsAggVacaciones As Boolean = False

                If mTRABAJADORC.ClaveCompania.Trim() = "003" And mTRABAJADORC.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORC, mPERIODOC, mCONCEPTOS, mCONCEPTOSANUALESC)
                Else
                    ValorUMAS = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A default FechaIngreso (midnight of the zero date) falls back to FechaAlta
                    ' as the start date.
                    FECHA_A = IIf(mTRABAJADORC.FechaIngreso = #12:00:00 AM#, mTRABAJADORC.FechaAlta, mTRABAJADORC.FechaIngreso)
                    ' In a non-leap fiscal year, a 29 February start date is moved to 28 February
                    ' so the anniversary date below can be built.
                    If mPERIODOC.IsBisiesto = False Then
                        If FECHA_A.Day.ToString = "29" And FECHA_A.Month.ToString = "2" Then
                            FECHA_A = FECHA_A.AddDays(-1)
                        End If
                    End If

                    ' The anniversary in the fiscal year, built with New Date so the machine's
                    ' culture plays no part.
                    Actividad = New Date(mPERIODOC.Ejercicio, FECHA_A.Month, FECHA_A.Day)


                    'determinar inicio primasvacacionales sin acumulado	
                    'IniP 

                    If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                        ' With "PA", the window is the period itself and the premium may be paid
                        ' in any period.
                        Fecha_IM = mPERIODOC.FechaInicial
                        Fecha_FM = mPERIODOC.FechaFinal
                        IsAggVacaciones = True
                    End If
                    ' With "IM" or "FM", the window is the whole accumulation month, but payment
                    ' is allowed only in the period that starts ("IM") or ends ("FM") that month.
                    ' Any other Frecuencia_PrimaVac value leaves IsAggVacaciones False, and
                    ' nothing is paid.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        ' The window covers the whole accumulation month. Dias_Mes supplies its
                        ' last day.
                        Fecha_IM = New Date(mPERIODOC.Ejercicio, mPERIODOC.MesAcumula, 1)
                        Fecha_FM = New Date(mPERIODOC.Ejercicio, mPERIODOC.MesAcumula, mPERIODOC.Dias_Mes)
                        If mPERIODOC.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                            IsAggVacaciones = True
                        End If
                        If mPERIODOC.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                            IsAggVacaciones = True
                        End If
                    End If


                    'FinP
                    dias_vac = mTRABAJADORC.f_vaca
                    Perc_vac = mTRABAJADORC.f_pvaca

                    ' Pays only when the start date is before the window and the anniversary lies
                    ' inside it. Example: for a worker who started on the 10th of a month in an
                    ' earlier year, with a window covering that same month of the fiscal year, the
                    ' anniversary falls in the window and the premium is paid.
                    If IsAggVacaciones = True And FECHA_A < Fecha_IM And Fecha_IM <= Actividad And Fecha_FM >= Actividad Then
                        ' Days from the start date to two months before the period start, divided
                        ' by 365, truncated, plus one. Example: 1100 days give 3.01, which
                        ' truncates to 3 and becomes 4.
                        Ant_Anios = DateDiff(DateInterval.Day, FECHA_A, DateAdd(DateInterval.Month, -2, mPERIODOC.FechaInicial)) / 365
                        Ant_Anios = CDbl(Math.Truncate(CDec(Ant_Anios)))
                        Ant_Anios = Ant_Anios + 1

                        ' Full yearly premium. Example: f_vaca 12, salary 400 and a 25 percent
                        ' premium give 1200.
                        .Item("21").Total = dias_vac * mTRABAJADORC.SueldoDiario * (Perc_vac / 100)
                        .Item("21").Cap1 = dias_vac
                        ' Company "009" re-prices the premium as a daily share of it (Cap3, the
                        ' total over 365) multiplied by a day count.
                        If mTRABAJADORC.ClaveCompania.Trim() = "009" Then
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim periodo_empresa As Integer = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(DateTime.Now.Year, FECHA_A.Month, FECHA_A.Day)) And (mPERIODOC.FechaFinal >= New Date(DateTime.Now.Year, FECHA_A.Month, FECHA_A.Day))
                            .Item("21").Total = .Item("21").Cap3 * periodo_empresa
                        End If

                        ' Same yearly-cap logic as the proportional variant, except the text
                        ' comparison trims both sides.
                        If mCONCEPTOSANUALESC IsNot Nothing Then
                            PERMIOEXENTO = mCONCEPTOSANUALESC.Item("EX21")
                            If mPERIODOC.IsAnioInicio = True Then
                                MaxExentoAnual = ValorUMAS
                            Else

                                If ValorUMAS.ToString.Trim = PERMIOEXENTO.AcumuladoAnual.ToString.Trim Then
                                    MaxExentoAnual = 0
                                Else
                                    MaxExentoAnual = ValorUMAS - PERMIOEXENTO.AcumuladoAnual
                                End If

                            End If
                            If MaxExentoAnual < 0 Then MaxExentoAnual = 0

                            ' The branches cover room above the premium, positive room and zero
                            ' room; the clamp above rules out negative room.
                            If MaxExentoAnual > .Item("21").Total Then

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf MaxExentoAnual > 0 Then

                                .Item("EX21").Total = MaxExentoAnual
                                .Item("21").Exento = MaxExentoAnual
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf MaxExentoAnual = 0 Then

                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If

                        Else
                            If ValorUMAS > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = ValorUMAS
                                .Item("PGR1").Total += (.Item("21").Total) - ValorUMAS
                                .Item("21").Exento = ValorUMAS
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If

                    ' Adds EX21's value to the running EXEN total whether or not this call paid a
                    ' premium.
                    .Item("EXEN").Total += .Item("EX21").Total


                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: Total comes only from captured values. When 21 is not captured, Total
    ''' keeps its prior value before the exemption split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mTRABAJADORC = mTRABAJADOR
                Dim mPERIODOC = mPERIODO
                Dim mCONCEPTOSANUALESC = mCONCEPTOSANUALES

                Dim MaxExentoAnual As Double
                Dim PERMIOEXENTO As CLS_CONCEPTO

                Dim ValorUMAS As Double
                ValorUMAS = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap2 is overwritten with the worker's f_pvaca, so the price is Cap1 days
                        ' × salary × that percentage.
                        .Item("21").Cap2 = mTRABAJADORC.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADORC.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        ' With no day count, Cap3 holds the amount directly, unlike the
                        ' proportional variant, where Cap3 is a percentage.
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If mCONCEPTOSANUALESC IsNot Nothing Then
                    PERMIOEXENTO = mCONCEPTOSANUALESC.Item("EX21")
                    Dim MaxExentoAnualCalc As Double

                    ' Here the room is a plain difference, clamped at zero, with no text
                    ' comparison.
                    If mPERIODOC.IsAnioInicio = True Then
                        MaxExentoAnualCalc = ValorUMAS
                    Else
                        MaxExentoAnualCalc = ValorUMAS - PERMIOEXENTO.AcumuladoAnual
                    End If
                    If MaxExentoAnualCalc < 0 Then MaxExentoAnualCalc = 0

                    MaxExentoAnual = MaxExentoAnualCalc

                    ' The same split as the other variants: all exempt below the room, otherwise
                    ' the room is exempt and the rest taxable.
                    If MaxExentoAnual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If MaxExentoAnual > 0 Then
                            .Item("EX21").Total = MaxExentoAnual
                            .Item("21").Exento = MaxExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    If ValorUMAS > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total) - ValorUMAS
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = ValorUMAS
                        .Item("21").Exento = ValorUMAS
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EX21 is added to the running EXEN total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Premium carried over from the previous fiscal year: a captured Cap1 amount, added to PGR1
    ''' and fully taxable. When not captured, Total keeps its prior value.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total

                'DETERMINACION DE EXENTOS
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Productivity bonus: the first nonzero of Cap1, Cap2 and Cap3 becomes Total, regardless of
    ''' the Capturado flag. If all are zero, Total is left as it was. It is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                'Exentos	

                .Item("22").Exento = 0

                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 amount, added to PGR1 and fully taxable. When not captured, Total keeps its
    ''' prior value.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total

                'DETERMINACION DE EXENTOS
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction for overpayment: a captured Cap1 becomes a negative Total, which is not added to
    ''' PGR1. Example: Cap1 500 gives Total -500 and Gravado -500.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                'DETERMINACION DE EXENTOS
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as the productivity bonus: Cap1, then Cap2, then Cap3, regardless of
    ''' Capturado. The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                'DETERMINACION DE EXENTOS
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rent aid: the captured amount in Cap1 is prorated to the days to be paid. When not captured,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mPERIODOC = mPERIODO
                Dim mTRABAJADORC = mTRABAJADOR

                ' Days in the month where the period starts, used as the divisor only in the last
                ' case below.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
                ' Days to pay: DVIG + DVAC + SEPD + DPEND, minus DIASF, DIASP and DIASS. Example:
                ' 15 + 0 + 0 + 0 − 2 = 13.
                Dim DiasIntegrar As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasIntegrar = DiasIntegrar - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                If .Item("27").Capturado = True Then
                    ' The divisor is 30 for company "008", 15 for CategoriaFactor "C", and
                    ' otherwise the days in the month. Example: Cap1 3000, 13 days and a divisor
                    ' of 30 give 1300.
                    If mTRABAJADORC.ClaveCompania.Trim() = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * DiasIntegrar
                    Else
                        If mTRABAJADORC.CategoriaFactor.Trim() = "C" Then
                            .Item("27").Total = .Item("27").Cap1 / 15 * DiasIntegrar
                        Else
                            .Item("27").Total = .Item("27").Cap1 / DiasMes * DiasIntegrar
                        End If
                    End If
                End If

                ' Added to PGR1 and fully taxable.
                .Item("PGR1").Total += .Item("27").Total

                'DETERMINACION DE EXENTOS
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


#End Region


End Class
