' Computes the remunerative payroll concepts for one worker and period: vacation pay, proportional
' vacation, the vacation premium with its exempt and taxable split, the prior-year premium,
' productivity prize, bonus, excess-payment discount, incentive and rent aid. Every method reads
' and writes entries of the shared concept collection by code, sets Total, Exento and Gravado on
' its own concept, and adds into the running totals PGR1 and, for the premium, EXEN. Call order
' matters: the proportional premium reads the totals of 20 and 20A, and p_20A marks concept 21 as
' captured, which changes the path p_21 takes if it runs afterwards. Each method catches any
' exception, shows it in a message box and does not rethrow, so a failure can leave concepts
' partly updated. None of the methods returns a value, so each returns Nothing.
Option Strict Off
Imports System.Math
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "Remunerativos Normales"
    ''' <summary>
    ''' Vacation pay. When captured, Cap1 holds days and is multiplied by the daily salary; with
    ''' Cap1 zero, Cap2 is taken as a fixed amount. When not captured, the days come from
    ''' DVAC.Total. Example: 5 days at a daily salary of 400 give 2000. The whole amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR '''FORMULAtrabajador
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("20").Capturado Then
                If lCONCEPTOS("20").Cap1 <> 0 Then
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap1 * lTRABAJADOR.SueldoDiario
                    ' Records the captured days on DVAC.Cap1 so readers of DVAC see the same days
                    ' used here.
                    lCONCEPTOS("DVAC").Cap1 = lCONCEPTOS("20").Cap1
                Else
                    lCONCEPTOS("20").Total = lCONCEPTOS("20").Cap2
                End If
            Else
                ' Not captured and no DVAC days: Total keeps whatever value it already held, and
                ' that value is still added to PGR1 below.
                If lCONCEPTOS("DVAC").Total > 0 Then
                    lCONCEPTOS("20").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS("DVAC").Total
                    lCONCEPTOS("20").Cap1 = lCONCEPTOS("DVAC").Total
                End If
            End If
            ' PGR1 is accumulated with +=, so running this method twice in the same calculation
            ' adds the amount twice.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("20").Total
            lCONCEPTOS("20").Exento = 0
            lCONCEPTOS("20").Gravado = lCONCEPTOS("20").Total - lCONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay. The vacation days for the worker's seniority are looked up,
    ''' turned into a per-day factor of days/365, and applied to the days worked (DNOM plus DPEND
    ''' plus an optional extra day) at the daily salary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lFactor As DataRow()
            Dim lDiasVacaciones As Integer
            Dim lPrimaVacacional As Double
            Dim lPorVacaMes As Double
            Dim lAntiguedad As Integer
            Dim dia_extra As Integer
            'Proporcional en base a los devengados de nominal y la pension
            Dim dias_mes_preactual = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            dia_extra = 0
            ' Adds one extra day only when all of these hold: the month of the period start has 31
            ' days, the period category starts with Q, the period closes the month, the worker
            ' type starts with C, and PagoConfianza is on. The operator is And, not AndAlso, so
            ' every operand is evaluated.
            If dias_mes_preactual = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dia_extra = 1
            End If
            ' Completed years plus one. A December hire with a period ending the next January
            ' gives 0 + 1 = 1.
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Apostrophes in the worker type are doubled so they do not end the quoted literal in
            ' the DataTable.Select filter. Seniority is compared as quoted text against the
            ' antiguedad column.
            lFactor = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")
            lDiasVacaciones = 0
            lPrimaVacacional = 0
            lPorVacaMes = 0
            ' With no matching factor row, the factor stays 0. 20A then totals 0 and 21.Cap1 is
            ' set to 0.
            If lFactor.Length > 0 Then
                lDiasVacaciones = CInt(lFactor(0)("dias_vacaciones"))
                lPrimaVacacional = CDbl(lFactor(0)("porcentaje_prima"))
                lPorVacaMes = lDiasVacaciones / 365
            End If
            ' Setting Capturado on concept 21 means a later call to p_21 takes its captured
            ' branch. There, Cap1 (this per-day factor) is multiplied by the daily salary and
            ' f_pvaca/100.
            lCONCEPTOS("21").Cap1 = lPorVacaMes
            lCONCEPTOS("21").Capturado = True
            lCONCEPTOS("20A").Cap1 = lPorVacaMes
            ' Example: 12 vacation days give 12/365 ≈ 0.03288. With 15 days worked and a daily
            ' salary of 400, that is 0.03288 × 15 × 400 ≈ 197.26. The whole amount is taxable.
            lCONCEPTOS("20A").Total = lPorVacaMes * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + dia_extra) * lTRABAJADOR.SueldoDiario
            lCONCEPTOS("20A").Exento = 0
            lCONCEPTOS("20A").Gravado = lCONCEPTOS("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium dispatcher. A captured concept is computed here directly. Otherwise the
    ''' company code and the TipoPrimaVacacional setting choose the proportional, anniversary or
    ''' captured routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Lc As CLS_CONCEPTO
            Dim lMontoExeLey As Double
            ' The legal exempt cap is 15 times the daily UMA or the daily minimum wage, chosen by
            ' the concept's Exento_UMA flag. With a daily value of 100, the cap is 1500.
            lMontoExeLey = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            If lCONCEPTOS("21").Capturado Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    ' Cap1 days × daily salary × f_pvaca percent. Example: 6 × 400 × 25/100 = 600.
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                Else
                    lCONCEPTOS("21").Total = 0
                End If
                lCONCEPTOS("EX21").Total = 0
                If lCONCEPTOS("21").Total <> 0 Then
                    ' If the cap exceeds the total, the whole total is exempt. Otherwise the cap
                    ' is exempt and the rest is taxable. Examples with a cap of 1500: a total of
                    ' 600 gives exempt 600 and taxable 0; a total of 2000 gives exempt 1500 and
                    ' taxable 500.
                    If lMontoExeLey > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("21").Total - lMontoExeLey)
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = lMontoExeLey
                        lCONCEPTOS("21").Exento = lMontoExeLey
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Company "003" reaches a premium routine only with category C. Other companies
                ' follow TipoPrimaVacacional; any value other than P, A or C computes nothing.
                ' This captured branch does not add to EXEN, while the three routines do.
                If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                End If
                If lTRABAJADOR.ClaveCompania.Trim <> "003" Then

                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation premium. When not captured, it is the f_pvaca percent of the vacation
    ''' pay in 20 plus 20A, so those two must be computed first. The exempt part is then limited by
    ''' what remains of the yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Lc As CLS_CONCEPTO
            Dim lMontoExeLey As Double
            Dim lMontoExento As Double
            lMontoExeLey = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            If lCONCEPTOS("21").Capturado Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS("21").Cap2 <> 0 Then
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap2
                ElseIf lCONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is read as a percent of the combined vacation pay. Example: (2000 +
                    ' 197.26) × 25/100 ≈ 549.32.
                    lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lCONCEPTOS("21").Cap3 / 100)
                Else
                    lCONCEPTOS("21").Total = 0
                End If
            Else
                ' Example with f_pvaca 25: (2000 + 197.26) × 0.25 ≈ 549.32.
                lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS("21").Cap1 = lCONCEPTOS("20").Cap1 + lCONCEPTOS("20A").Cap1
            End If
            ' With the annual collection, the exemption left is the cap minus the EX21 amount
            ' already exempted this year. In the year's first period the full cap applies.
            ' Example: cap 1500 with 900 accumulated leaves 600, so a total of 549.32 is fully
            ' exempt, and a total of 800 gives exempt 600 and taxable 200.
            If Not mCONCEPTOSANUALES Is Nothing Then
                Dim ltemp As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio Then
                    lMontoExento = lMontoExeLey
                Else
                    ' When the cap and the accumulated amount render to the same text, no
                    ' exemption remains.
                    If lMontoExeLey.ToString() = ltemp.AcumuladoAnual.ToString() Then
                        lMontoExento = 0
                    Else
                        lMontoExento = lMontoExeLey - ltemp.AcumuladoAnual
                    End If

                End If
                ' Accumulated exemptions above the cap would give a negative remainder; it is held
                ' at 0 so the taxable amount never exceeds the total.
                If lMontoExento < 0 Then
                    lMontoExento = 0
                End If
                If lMontoExento > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If lMontoExento > 0 Then
                        lCONCEPTOS("EX21").Total = lMontoExento
                        lCONCEPTOS("21").Exento = lMontoExento
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' Without annual data, only the per-call cap applies. The first branch needs a
                ' positive total; otherwise, including a zero total, the cap itself is recorded as
                ' exempt and taxable is the total minus the cap.
                If lMontoExeLey > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("PGR1").Total += (lCONCEPTOS("21").Total - lMontoExeLey)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = lMontoExeLey
                    lCONCEPTOS("21").Exento = lMontoExeLey
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If
            ' EXEN gathers exempt amounts across concepts. Using += means each call adds EX21
            ' again.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium. The full premium is paid in the period whose date window
    ''' contains the hire anniversary for the period's fiscal year. Company "003" with
    ''' CategoriaFactor "S" is handed to the proportional routine instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Lc As CLS_CONCEPTO
            Dim lFactor As DataRow()
            Dim lDiasVaca As Integer = 0
            Dim lDiasPrimaVaca As Integer = 0
            Dim lAntiguedad As Double
            Dim lMontoExeLey As Double
            Dim lMontoExento As Double
            Dim lFechaBase As Date
            Dim lAmdFechaBase As String
            Dim lTotDias As Integer
            Dim lIsOK As Boolean = False
            Dim lFechaTemp1 As Date
            Dim lFechaTemp2 As Date
            ' CategoriaFactor is compared here without trimming, unlike the trimmed comparison in
            ' p_21.
            If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                Exit Function
            End If
            lMontoExeLey = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' An unset FechaIngreso equals Nothing, the default Date, so the registration date
            ' FechaAlta is used as the base instead.
            lFechaBase = IIf(lTRABAJADOR.FechaIngreso = Nothing, lTRABAJADOR.FechaAlta, lTRABAJADOR.FechaIngreso)
            ' A February 29 base date in a non-leap period is moved back to February 28 so the
            ' anniversary text below forms a valid date.
            If Not lPERIODO.IsBisiesto And lFechaBase.Day.ToString() = "29" And lFechaBase.Month.ToString() = "2" Then lFechaBase = lFechaBase.AddDays(-1)
            ' Builds the anniversary in the period's fiscal year as day/month/year text. It is
            ' parsed by CDate under the current culture.
            lAmdFechaBase = lFechaBase.Day.ToString() & "/" & lFechaBase.Month.ToString() & "/" & lPERIODO.Ejercicio.ToString.Trim
            ' PA frequency: the window is the period itself, and every period is eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then lFechaTemp1 = lPERIODO.FechaInicial : lFechaTemp2 = lPERIODO.FechaFinal : lIsOK = True
            ' IM and FM frequencies: the window is the whole MesAcumula month. It is eligible only
            ' in the month's opening period (IM) or closing period (FM). Any other frequency
            ' leaves lIsOK False and nothing is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                lFechaTemp1 = CDate("1/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                lFechaTemp2 = CDate(lPERIODO.Dias_Mes & "/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio)
                If lPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then lIsOK = True
                If lPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then lIsOK = True
            End If

            lDiasVaca = lTRABAJADOR.f_vaca
            lDiasPrimaVaca = lTRABAJADOR.f_pvaca
            ' Pays only if the base date falls before the window and the anniversary falls inside
            ' it. Example: with a hire on 10/03/2015 and a PA period 01/03–15/03/2024, the
            ' anniversary 10/03/2024 is inside the window, so the premium is paid. In the period
            ' 16/03–31/03 it is not.
            If lIsOK And lFechaBase < lFechaTemp1 And lFechaTemp1 <= CDate(lAmdFechaBase) And lFechaTemp2 >= CDate(lAmdFechaBase) Then
                lAntiguedad = ((DateDiff(DateInterval.Day, lFechaBase, lPERIODO.FechaInicial.AddMonths(-2), vbSunday, vbFirstJan1)) / (365))
                lAntiguedad = Decimal.Truncate(lAntiguedad)
                lAntiguedad = lAntiguedad + 1
                ' Full premium = vacation days × daily salary × f_pvaca percent. Example: 12 × 400
                ' × 25/100 = 1200. Cap1 keeps the days.
                lCONCEPTOS("21").Total = lDiasVaca * lTRABAJADOR.SueldoDiario * (lDiasPrimaVaca / 100)
                lCONCEPTOS("21").Cap1 = lDiasVaca
                ' Company "009" keeps a daily share of the premium (total/365) in Cap3 and
                ' recomputes the total from it and lTotDias.
                If lTRABAJADOR.ClaveCompania.Trim = "009" Then
                    lCONCEPTOS("21").Cap3 = lCONCEPTOS("21").Total / 365
                    lTotDias = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(lFechaBase.Day.ToString & "/" & lFechaBase.Month.ToString & "/" & Date.Now.Year), vbSunday, vbFirstJan1) And Date.Compare(lPERIODO.FechaFinal, CDate(lFechaBase.Day.ToString & "/" & lFechaBase.Month.ToString & "/" & Date.Now.Year)) >= 0
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap3 * lTotDias
                End If
                ' Same remaining-yearly-exemption rule as the proportional routine, including the
                ' text-equality shortcut and the clamp at zero.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Lc = mCONCEPTOSANUALES("EX21")
                    If lPERIODO.IsAnioInicio Then
                        lMontoExento = lMontoExeLey
                    Else

                        If lMontoExeLey.ToString().Trim = Lc.AcumuladoAnual.ToString().Trim Then
                            lMontoExento = 0
                        Else
                            lMontoExento = lMontoExeLey - Lc.AcumuladoAnual
                        End If
                    End If
                    If lMontoExento < 0 Then
                        lMontoExento = 0
                    End If
                    If lMontoExento > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    ElseIf lMontoExento > 0 Then
                        lCONCEPTOS("EX21").Total = lMontoExento
                        lCONCEPTOS("21").Exento = lMontoExento
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    ElseIf lMontoExento = 0 Then
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                Else

                    If lMontoExeLey > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                        lCONCEPTOS("EX21").Total = lMontoExeLey
                        lCONCEPTOS("PGR1").Total += (lCONCEPTOS("21").Total - lMontoExeLey)
                        lCONCEPTOS("21").Exento = lMontoExeLey
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            End If
            ' This runs whether or not the anniversary fell in the window, adding EX21.Total as it
            ' currently stands.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium. Cap1 days are priced at the daily salary and the worker's f_pvaca
    ''' percent; with Cap1 zero, Cap3 is taken as the amount. An uncaptured concept keeps its
    ''' existing Total. The exempt split follows the same yearly-cap rule.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Lc As CLS_CONCEPTO
            Dim lMontoExeLey As Double
            Dim lMontoExento As Double
            lMontoExeLey = IIf(lCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            If lCONCEPTOS("21").Capturado Then
                If lCONCEPTOS("21").Cap1 <> 0 Then
                    ' Cap2 is overwritten with the worker's premium percent, replacing any
                    ' captured Cap2 value.
                    lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap1 * lTRABAJADOR.SueldoDiario * (lCONCEPTOS("21").Cap2 / 100)
                Else
                    lCONCEPTOS("21").Total = lCONCEPTOS("21").Cap3
                End If
            End If
            If Not mCONCEPTOSANUALES Is Nothing Then
                Lc = mCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio Then
                    lMontoExento = lMontoExeLey
                Else
                    ' No text-equality shortcut here. A remainder that is equal or negative still
                    ' ends at 0 through the clamp below.
                    lMontoExento = lMontoExeLey - Lc.AcumuladoAnual
                End If
                If lMontoExento < 0 Then
                    lMontoExento = 0
                End If
                If lMontoExento > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If lMontoExento > 0 Then
                        lCONCEPTOS("EX21").Total = lMontoExento
                        lCONCEPTOS("21").Exento = lMontoExento
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        lCONCEPTOS("EX21").Total = 0
                        lCONCEPTOS("21").Exento = 0
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    End If
                End If
            Else
                If lMontoExeLey > lCONCEPTOS("21").Total And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("PGR1").Total += (lCONCEPTOS("21").Total - lMontoExeLey)
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = lMontoExeLey
                    lCONCEPTOS("21").Exento = lMontoExeLey
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                End If
            End If
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium from the previous fiscal year. When captured, Cap1 is taken as the amount.
    ''' It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("21A").Capturado Then
                lCONCEPTOS("21A").Total = lCONCEPTOS("21A").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("21A").Total
            lCONCEPTOS("21A").Exento = 0
            lCONCEPTOS("21A").Gravado = lCONCEPTOS("21A").Total - lCONCEPTOS("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity prize: the first nonzero of Cap1, Cap2 and Cap3 becomes the total, without
    ''' checking Capturado. If all three are zero, the existing Total is kept. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("22").Cap1 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap1
            ElseIf lCONCEPTOS("22").Cap2 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap2
            ElseIf lCONCEPTOS("22").Cap3 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("22").Total
            lCONCEPTOS("22").Exento = 0
            lCONCEPTOS("22").Gravado = lCONCEPTOS("22").Total - lCONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount. It is fully taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("23").Capturado Then
                lCONCEPTOS("23").Total = lCONCEPTOS("23").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("23").Total
            lCONCEPTOS("23").Exento = 0
            lCONCEPTOS("23").Gravado = lCONCEPTOS("23").Total - lCONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Discount for excess payment. The captured Cap1 amount is negated, so 300 becomes -300.
    ''' Unlike its neighbours, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("24").Capturado Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap1 * -1
            End If
            lCONCEPTOS("24").Exento = 0
            lCONCEPTOS("24").Gravado = lCONCEPTOS("24").Total - lCONCEPTOS("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive: same first-nonzero rule over Cap1, Cap2 and Cap3 as the productivity prize, fully
    ''' taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("25").Cap1 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap1
            ElseIf lCONCEPTOS("25").Cap2 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap2
            ElseIf lCONCEPTOS("25").Cap3 <> 0 Then
                lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("25").Total
            lCONCEPTOS("25").Exento = 0
            lCONCEPTOS("25").Gravado = lCONCEPTOS("25").Total - lCONCEPTOS("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid. The captured monthly amount in Cap1 is prorated by days paid. The divisor is 30
    ''' for company "008", 15 for category C, and otherwise the number of days in the month of the
    ''' period start.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lDiasPagados As Double
            ' Calendar days in the month of the period start, for example 31 for a period starting
            ' in March.
            Dim dias_mes_preactual = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            ' Paid days are the DVIG, DVAC, SEPD and DPEND day counts, minus the DIASF, DIASP and
            ' DIASS counts subtracted on the next line.
            lDiasPagados = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total
            lDiasPagados -= lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASS").Total
            If lCONCEPTOS("27").Capturado Then
                If lTRABAJADOR.ClaveCompania.Trim = "008" Then
                    lCONCEPTOS("27").Total = lCONCEPTOS("27").Cap1 / 30 * lDiasPagados
                Else
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Example: Cap1 3000 with 15 days less 2 subtracted days gives 3000 / 15 ×
                        ' 13 = 2600.
                        lCONCEPTOS("27").Total = lCONCEPTOS("27").Cap1 / 15 * lDiasPagados
                    Else
                        ' Example: Cap1 3100 in a 31-day month with 31 paid days gives 3100 / 31 ×
                        ' 31 = 3100.
                        lCONCEPTOS("27").Total = lCONCEPTOS("27").Cap1 / dias_mes_preactual * lDiasPagados
                    End If
                End If
            End If
            ' Not captured: Total keeps its existing value, which is still added to PGR1 and
            ' treated as fully taxable.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("27").Total
            lCONCEPTOS("27").Exento = 0
            lCONCEPTOS("27").Gravado = lCONCEPTOS("27").Total - lCONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
