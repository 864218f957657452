' Computes vacation pay, proportional vacation accrual, the vacation premium and several bonus and
' discount concepts for one worker and period. Each method reads the worker, the period and a
' keyed concept collection, then writes Total, Exento and Gravado on the entries it owns. Most
' methods also add into the shared running entries PGR1 and EXEN. Order matters:
' p_20A_VacacionesProporcionNom marks concept 21 as captured, and the premium paths read the
' totals of 20 and 20A, so 20 and 20A must be computed before 21. Settings come from the global
' gPARAMS02, and seniority rows come from dbTIPOSINTEGRACION.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.FUNCIONES.DATOS
Imports MinetraLogic
Partial Public Class CLS_CRYSTAL_DRANORO_027 : Implements I_FORMULARIO
    ''' <summary>
    ''' Prices vacation days (concept 20) at the daily salary. When captured, Cap1 holds days, so 3
    ''' days at SueldoDiario 500 give 1500; if Cap1 is zero, Cap2 is taken as a ready amount. When
    ''' not captured, the day count comes from DVAC.Total, so 6 days at 500 give 3000. If DVAC.Total
    ''' is not positive, Total keeps whatever value it already had.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '20 VACACIONES
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0D Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC so both entries agree on the day
                            ' count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Records the day count in Cap1, because the proportional premium
                            ' later sums 20.Cap1 and 20A.Cap1.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The whole amount is added to PGR1 and treated as fully taxable; each call
                    ' adds again, so calling it twice in one run counts it twice.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, and any writes made before the failure stay in
            ' the collection; every method below handles errors the same way.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues vacation in proportion to the days paid in the period (concept 20A), at a daily
    ''' factor equal to the entitled vacation days divided by 365.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim renglones() As DataRow
                        Dim dias_vacaciones As Integer, tmp1 As Double, prima As Double
                        Dim Antiguedad As Integer, Aplica_cqna As Integer
                        Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Aplica_cqna = 0
                        ' Adds one extra paid day (Aplica_cqna = 1) only when all of these hold:
                        ' the month has 31 days, the period category starts with Q, this is the
                        ' month-end period, the worker type starts with C, and PagoConfianza is
                        ' on. And evaluates every operand, so a null TipoTrabajador raises an
                        ' error here.
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                            If gPARAMS02.PagoConfianza = True Then
                                Aplica_cqna = 1
                            End If
                        End If
                        ' Completed years plus one. Someone hired in December and paid in the
                        ' following January gets 0 + 1 = 1.
                        Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Looks up the row for the worker type and seniority, with single quotes
                        ' doubled for the filter syntax; seniority is compared as text. If no row
                        ' matches, the factor stays 0 and every total below is 0.
                        renglones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                        dias_vacaciones = 0 : prima = 0.0# : tmp1 = 0.0#
                        If renglones.Length > 0 Then
                            ' Only the first matching row is used, even if the table holds
                            ' duplicates.
                            dias_vacaciones = renglones(0)("dias_vacaciones")
                            prima = renglones(0)("porcentaje_prima")
                            tmp1 = dias_vacaciones / 365.0#
                        End If
                        ' Puts the factor into 21.Cap1 and marks 21 as captured. As a result,
                        ' p_21_PRIMA_VACACIONAL_ takes its captured branch and gets Total = factor
                        ' × SueldoDiario × f_pvaca/100. This method must therefore run before the
                        ' premium.
                        .Item("21").Cap1 = tmp1
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = tmp1
                        ' Example: 12 entitled days give 12/365 ≈ 0.03288. With DNOM 15, DPEND 0
                        ' and the extra day, 0.03288 × 16 × 500 ≈ 263.01.
                        .Item("20A").Total = tmp1 * (.Item("DNOM").Total + .Item("DPEND").Total + Aplica_cqna) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        ' Fully taxable. Unlike concept 20, this amount is not added to PGR1 here.
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). A captured value is priced here with a
    ''' single per-call exemption cap. Otherwise the work goes to the anniversary, proportional or
    ''' captured variant, chosen by company and by TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The exemption cap is 15 days of either the daily UMA or the daily
                        ' minimum wage, depending on the concept's Exento_UMA flag; a daily UMA of
                        ' 100 gives 1500.
                        Dim EXENTO_MONTO As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0D Then
                                ' Cap1 is a day count priced at the premium percentage: 12 days ×
                                ' 500 × 25/100 = 1500. Cap2 is a ready amount, and with neither
                                ' the total is 0.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0D Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If
                            .Item("EX21").Total = 0
                            If .Item("21").Total <> 0 Then
                                ' The test is strict, so a total exactly equal to the cap goes to
                                ' the else branch, with Exento equal to the cap and Gravado 0.
                                If EXENTO_MONTO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    ' PGR1 receives the total minus the cap, which is negative in
                                    ' this branch: a total of 1200 against a cap of 1500 lowers
                                    ' PGR1 by 300.
                                    .Item("PGR1").Total += .Item("21").Total - EXENTO_MONTO
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = EXENTO_MONTO
                                    .Item("21").Exento = EXENTO_MONTO
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                End If
                            End If
                        Else
                            'PARA NORMATIVIDAD
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Under company 003, only CategoriaFactor C gets the anniversary
                                ' calculation; any other category under 003 gets no premium from
                                ' this path.
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                            ' Other companies choose by TipoPrimaVacacional: P is proportional, A
                            ' is anniversary and C is captured. Any other value leaves concept 21
                            ' as it was.
                            If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the premium as a percentage of the vacation pay already in 20 and 20A. The
    ''' exemption is limited by what remains of the yearly cap once earlier exempt amounts are
    ''' subtracted.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXENTO_MONTO As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                        Dim EXENTO_MONTO_ANUAL As Double
                        Dim oEXEN_ACU As CLS_CONCEPTO
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0D Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0D Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0D Then
                                ' Cap3 is a percentage applied to the vacation pay: (3000 + 263) ×
                                ' 25/100 = 815.75.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' Uncaptured path: with 20 at 3000, 20A at 263 and f_pvaca 25, the
                            ' premium is 815.75. Cap1 keeps the combined day basis.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If
                        '(\/)21.12.2017
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            ' AcumuladoAnual of EX21 in the annual collection is the premium
                            ' exemption already used this year. In the first period of the year
                            ' the full cap is available.
                            oEXEN_ACU = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                EXENTO_MONTO_ANUAL = EXENTO_MONTO
                            Else
                                ' The equality test compares the text forms of the two doubles.
                                ' When the texts differ, the difference is used, and a negative
                                ' result is raised to 0 on the next line.
                                If EXENTO_MONTO.ToString = oEXEN_ACU.AcumuladoAnual.ToString Then
                                    EXENTO_MONTO_ANUAL = 0
                                Else
                                    EXENTO_MONTO_ANUAL = EXENTO_MONTO - oEXEN_ACU.AcumuladoAnual
                                End If
                            End If
                            If EXENTO_MONTO_ANUAL < 0 Then EXENTO_MONTO_ANUAL = 0
                            ' Example: a cap of 1500 with 600 already used leaves 900. A total of
                            ' 1200 then gives Exento 900 and Gravado 300, while a total of 800 is
                            ' wholly exempt.
                            If EXENTO_MONTO_ANUAL > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            Else
                                If EXENTO_MONTO_ANUAL > 0 Then
                                    .Item("EX21").Total = EXENTO_MONTO_ANUAL
                                    .Item("21").Exento = EXENTO_MONTO_ANUAL
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                End If
                            End If
                        Else
                            '(/\)
                            If EXENTO_MONTO > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_MONTO
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            Else
                                ' Covers a total at or above the cap, and a total that is zero or
                                ' negative. A total of 2000 against 1500 gives Exento 1500 and
                                ' Gravado 500; a total of 0 gives 0.
                                .Item("EX21").Total = Math.Min(EXENTO_MONTO, .Item("21").Total)
                                .Item("21").Exento = .Item("EX21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            End If
                        End If
                        ' Adds this call's exempt premium to the running exempt total in EXEN.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the full yearly premium once, in the period whose payment window holds the worker's
    ''' anniversary. The window and the pay trigger come from Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim oEXEN_ACU As CLS_CONCEPTO
                        Dim renglones() As DataRow
                        Dim mFecha As DateTime, dias_diferencia As Double

                        Dim vacaciones As Integer = 0
                        Dim porcentaje_prima As Integer = 0
                        Dim EXENTO_MONTO_ANUAL As Double, EXENTO_MONTO As Double
                        Dim Dias_Antig As Integer
                        Dim fsfecha As String
                        Dim inicio_aniv As DateTime, fin_aniv As DateTime
                        Dim Confirma_Pagoa As Boolean = False
                        ' Company 003 with category S is sent to the proportional calculation, and
                        ' nothing else in this method runs.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            EXENTO_MONTO = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                            ' A default (unset) FechaIngreso falls back to FechaAlta.
                            mFecha = CDate(IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                            ' A hire date of 29 February is moved to the 28th in non-leap periods,
                            ' so the anniversary string below still parses.
                            If mPERIODO.IsBisiesto = False And mFecha.Day.ToString = "29" And mFecha.Month.ToString = "2" Then
                                mFecha = mFecha.AddDays(-1)
                            End If
                            ' Builds the anniversary in the fiscal year as day/month/year text.
                            ' CDate parses it with the current culture, so that culture must read
                            ' the day first.
                            fsfecha = mFecha.Day.ToString & "/" & mFecha.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            ' PA uses the period itself as the window and always allows payment.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                inicio_aniv = mPERIODO.FechaInicial
                                fin_aniv = mPERIODO.FechaFinal
                                Confirma_Pagoa = True
                            End If
                            ' IM and FM use the whole accumulation month as the window. Payment is
                            ' allowed only in the month's first period (IM) or last period (FM).
                            ' For any other frequency, payment is never confirmed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                inicio_aniv = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                fin_aniv = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Confirma_Pagoa = True
                                If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Confirma_Pagoa = True
                            End If
                            ' porcentaje_prima is an Integer, so any fractional part of f_pvaca is
                            ' rounded away on assignment.
                            vacaciones = mTRABAJADOR.f_vaca : porcentaje_prima = mTRABAJADOR.f_pvaca
                            ' Pays only when payment is confirmed, the worker started before the
                            ' window, and this year's anniversary falls inside the window.
                            ' Otherwise concept 21 is left untouched.
                            If (Confirma_Pagoa = True And mFecha < inicio_aniv) And (inicio_aniv <= CDate(fsfecha) And fin_aniv >= CDate(fsfecha)) Then
                                dias_diferencia = (DateDiff(DateInterval.Day, mFecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                dias_diferencia = Convert.ToDouble(Decimal.Truncate(dias_diferencia)) '(\/)10022025
                                dias_diferencia += 1
                                ' Full yearly premium: 12 days × 500 × 25/100 = 1500, with the
                                ' days kept in Cap1.
                                .Item("21").Total = vacaciones * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                                .Item("21").Cap1 = vacaciones
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then 'PARA NORMATIVIDAD
                                    ' For company 009, the premium is spread into a daily share
                                    ' (Total/365, kept in Cap3) and then multiplied by Dias_Antig.
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    ' Dias_Antig counts the days from a fixed start date to this
                                    ' year's anniversary. The And with a Boolean keeps that count
                                    ' when the period ends on or after the anniversary (True is
                                    ' −1, all bits set), and turns it into 0 otherwise.
                                    Dias_Antig = (DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(mPERIODO.Ejercicio, mFecha.Month, mFecha.Day)) And (mPERIODO.FechaFinal >= New Date(mPERIODO.Ejercicio, mFecha.Month, mFecha.Day)))
                                    .Item("21").Total = .Item("21").Cap3 * (Dias_Antig)
                                End If
                                ''PRIMA VACACIONAL()
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    oEXEN_ACU = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        EXENTO_MONTO_ANUAL = EXENTO_MONTO
                                    Else
                                        ' Here the text forms are also trimmed before the
                                        ' comparison.
                                        If EXENTO_MONTO.ToString.Trim = oEXEN_ACU.AcumuladoAnual.ToString.Trim Then
                                            EXENTO_MONTO_ANUAL = 0
                                        Else
                                            EXENTO_MONTO_ANUAL = EXENTO_MONTO - oEXEN_ACU.AcumuladoAnual
                                        End If
                                    End If
                                    If EXENTO_MONTO_ANUAL < 0 Then EXENTO_MONTO_ANUAL = 0
                                    ' After the negative clamp, exactly one of these three
                                    ' branches applies.
                                    If EXENTO_MONTO_ANUAL > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                    ElseIf EXENTO_MONTO_ANUAL > 0 Then
                                        .Item("EX21").Total = EXENTO_MONTO_ANUAL
                                        .Item("21").Exento = EXENTO_MONTO_ANUAL
                                        .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                    ElseIf EXENTO_MONTO_ANUAL = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                    End If
                                Else
                                    If EXENTO_MONTO > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += .Item("21").Total - EXENTO_MONTO
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = Math.Min(EXENTO_MONTO, .Item("21").Total)
                                        .Item("21").Exento = .Item("EX21").Total
                                        .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                    End If
                                End If
                            End If
                            ' EX21's current total is added to EXEN even when the payment branch
                            ' was skipped, so whatever EX21 already held is counted.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium comes only from captured values, and the exemption is limited by the yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mEXEN_ACUM_MONTO As Double
                        Dim EXENTO_MONTO As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                        Dim oEXEN_ACU As CLS_CONCEPTO
                        ' When not captured, Total keeps whatever value it already had, and only
                        ' the exemption split is recalculated.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0D Then
                                ' Cap2 is overwritten with the worker's f_pvaca, so any captured
                                ' percentage is replaced before it is used.
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                ' With Cap1 at zero, Cap3 is taken as a ready amount.
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If
                        '(\/)09122025 ' AUTOMATIZADO PARA QUE LO IMPORTE DE LOS ACUMULADOS ANUALES
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            oEXEN_ACU = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                mEXEN_ACUM_MONTO = EXENTO_MONTO
                            Else
                                ' There is no text-equality step here: the used amount is simply
                                ' subtracted, and a negative result is raised to 0.
                                mEXEN_ACUM_MONTO = EXENTO_MONTO - oEXEN_ACU.AcumuladoAnual
                            End If
                            '07.04.2025 PARA EVITAR QUE TOME NEGATIVOS
                            If mEXEN_ACUM_MONTO < 0 Then mEXEN_ACUM_MONTO = 0
                            If mEXEN_ACUM_MONTO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            Else
                                If mEXEN_ACUM_MONTO > 0 Then
                                    .Item("EX21").Total = mEXEN_ACUM_MONTO
                                    .Item("21").Exento = mEXEN_ACUM_MONTO
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                                End If
                            End If
                        Else
                            '(/\)09122025 
                            If EXENTO_MONTO > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_MONTO
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            Else
                                .Item("EX21").Total = Math.Min(EXENTO_MONTO, .Item("21").Total)
                                .Item("21").Exento = .Item("EX21").Total
                                .Item("21").Gravado = (.Item("21").Total) - .Item("21").Exento
                            End If
                        End If
                        ' Adds the exempt premium to EXEN, as the other variants do.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A previous-year vacation premium (concept 21A). It is fully taxable and is added to PGR1;
    ''' when not captured, the existing Total is used.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The productivity award (concept 22) takes the first non-zero of Cap1, Cap2 and Cap3. If all
    ''' three are zero, Total keeps its earlier value. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0D Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0D Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0D Then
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
    '(\/)06032025
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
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
    '(/\)06032025
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    '(\/)22122022
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0D Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0D Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0D Then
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
    '(/\)22122022
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DIAS_DESC As Double
                    ' Worked days are the sum of DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP
                    ' and DIASS. For example, 15 + 0 + 0 + 0 − 0 gives 15.
                    DIAS_DESC = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                    DIAS_DESC = DIAS_DESC - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    If .Item("27").Capturado = True Then
                        ' Company 008 divides the monthly amount by 30, category C divides it by
                        ' 15, and everything else divides by the calendar days of the period's
                        ' month. For example, 3000 / 31 × 15 ≈ 1451.61.
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then  'PARA NORMATIVIDAD
                            .Item("27").Total = (.Item("27").Cap1 / 30) * DIAS_DESC
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * DIAS_DESC
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / (DIAS_MES)) * DIAS_DESC
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
End Class
