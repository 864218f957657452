' Computes payroll earning concepts for one worker and period: vacation pay, proportional
' vacation, vacation premium with its tax-exempt split, productivity and incentive bonuses, a
' gratification, an overpayment discount and a rent allowance. Every method works by side effect
' on the concept collection passed in: it reads day counts and captured values from other entries
' and writes Total, Exento, Gravado and capture fields back. Several earnings add their Total to
' the shared PGR1 entry, and the premium helpers add their exempt part to EXEN.
' p_20A_VacacionesProporcionNom marks concept 21 as captured and sets its Cap1, so running it
' first changes the branch p_21_PRIMA_VACACIONAL_ takes. Any exception is shown in a message box,
' and the remaining steps of that method are skipped.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MODULO_DEFAULT

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "NOMINA "


    ''' <summary>
    ''' Vacation pay (concept 20). When it is captured, Cap1 is a number of days paid at the daily
    ''' salary, and a zero Cap1 falls back to Cap2 as a fixed amount. When it is not captured, the
    ''' days already in DVAC are used. Example: Cap1 = 6 and SueldoDiario = 500 give Total = 3000.
    ''' The function declares no return type and returns nothing; its result is the change it makes
    ''' to the collection.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If uCONCEPTOS("20").Capturado = True Then ''Validamos si se capturó el Concepto..
                If uCONCEPTOS("20").Cap1 <> 0 Then ''Si se indico un monto... se multiplica por el salario diario
                    uCONCEPTOS("20").Total = uCONCEPTOS("20").Cap1 * uTRABAJADOR.SueldoDiario
                    ' Copies the captured days into DVAC.Cap1 so the day concept agrees with what
                    ' was paid.
                    uCONCEPTOS("DVAC").Cap1 = uCONCEPTOS("20").Cap1
                Else
                    uCONCEPTOS("20").Total = uCONCEPTOS("20").Cap2
                End If
            Else
                ' Without capture nothing is written unless DVAC holds a positive day count, so
                ' Total keeps whatever value the collection already had.
                If uCONCEPTOS("DVAC").Total > 0 Then
                    uCONCEPTOS("20").Total = uTRABAJADOR.SueldoDiario * uCONCEPTOS("DVAC").Total
                    uCONCEPTOS("20").Cap1 = uCONCEPTOS("DVAC").Total
                End If
            End If
            ' PGR1 is a shared sum that several earnings here add their Total to; this addition
            ' happens on every path, including a zero or unchanged Total.
            uCONCEPTOS("PGR1").Total += uCONCEPTOS("20").Total


            ' Vacation pay has no exempt part, so Gravado ends equal to Total.
            uCONCEPTOS("20").Exento = 0
            uCONCEPTOS("20").Gravado = uCONCEPTOS("20").Total - uCONCEPTOS("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Proportional vacation accrued in a payroll (concept 20A). Looks up the vacation days for the
    ''' worker type and seniority, turns them into a per-day factor of days/365, and applies it to
    ''' the paid days DNOM plus DPEND plus an optional extra day. Example: 12 vacation days give
    ''' 12/365 ≈ 0.03288; with DNOM 15, DPEND 0 and the extra day, 16 × 0.03288 × 500 ≈ 263.01.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim drFactores() As System.Data.DataRow
            Dim diasVacaciones As Integer


            Dim aniosAntiguedad As Integer
            ' Days in the month of the period start, used only to detect a 31-day month.
            Dim diasMes As Integer = System.DateTime.DaysInMonth(Year(uPERIODO.FechaInicial), Month(uPERIODO.FechaInicial))
            Dim Pprima_vac As Double
            Dim factorVac As Double
            Dim nd As Integer = 0
            ' The extra day nd = 1 applies only when the month has 31 days, the period category
            ' starts with Q, the period closes the month, the worker type starts with C and the
            ' PagoConfianza parameter is on; otherwise nd stays 0.
            If diasMes = 31 And Mid(uPERIODO.Categoria, 1, 1) = "Q" And uPERIODO.IsMesFin = True And Mid(uTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nd = 1
            End If


            ' Completed years of service at the period end plus one. Hired in December with a
            ' period ending the next January gives 0 + 1 = 1.
            aniosAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is compared as a quoted text value in the DataTable filter, and only the
            ' first matching row is used.
            drFactores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & aniosAntiguedad & "'")
            diasVacaciones = 0
            Pprima_vac = 0
            factorVac = 0
            ' With no matching row all factors stay zero, so 20A.Total and 21.Cap1 become 0.
            If drFactores.Length > 0 Then
                diasVacaciones = drFactores(0)("dias_vacaciones")
                Pprima_vac = drFactores(0)("porcentaje_prima")
                factorVac = diasVacaciones / 365
            End If
            ' Marks concept 21 as captured with the factor in Cap1. When p_21_PRIMA_VACACIONAL_
            ' runs afterwards, it takes its captured branch and multiplies this factor by the
            ' daily salary and f_pvaca.
            uCONCEPTOS("21").Cap1 = factorVac
            uCONCEPTOS("21").Capturado = True
            uCONCEPTOS("20A").Cap1 = factorVac
            uCONCEPTOS("20A").Total = factorVac * (uCONCEPTOS("DNOM").Total + uCONCEPTOS("DPEND").Total + nd) * uTRABAJADOR.SueldoDiario

            ' 20A is fully taxable and, unlike concept 20, is not added to PGR1.
            uCONCEPTOS("20A").Exento = 0
            uCONCEPTOS("20A").Gravado = uCONCEPTOS("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium (concept 21). A captured value is evaluated here: Cap1 counts as days at
    ''' the daily salary times the premium percentage f_pvaca, otherwise Cap2 counts as an amount,
    ''' otherwise the premium is zero. Without capture, the work is handed to the anniversary,
    ''' proportional or captured rule, chosen by company and by the TipoPrimaVacacional parameter.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Exempt ceiling is fifteen times the daily UMA, or fifteen times the minimum wage
            ' when Exento_UMA is off; a daily value of 100 gives 1500.
            Dim UMA_15 As Double = IIf(uCONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If uCONCEPTOS("21").Capturado = True Then
                If uCONCEPTOS("21").Cap1 <> 0 Then
                    ' Example: Cap1 = 6, SueldoDiario = 500 and f_pvaca = 25 give 6 × 500 × 0.25 =
                    ' 750.
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap1 * uTRABAJADOR.SueldoDiario * (uTRABAJADOR.f_pvaca / 100)
                ElseIf uCONCEPTOS("21").Cap2 <> 0 Then
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap2
                Else
                    uCONCEPTOS("21").Total = 0

                End If
                ' EX21 is reset first, so a zero or negative Total leaves EX21 at zero.
                uCONCEPTOS("EX21").Total = 0
                If uCONCEPTOS("21").Total > 0 Then
                    If uCONCEPTOS("21").Total <> 0 Then
                        ' Below the ceiling the whole premium is exempt: 750 against 1500 gives
                        ' Exento 750 and Gravado 0. Otherwise the exempt part is capped at the
                        ' ceiling, so 2000 splits into 1500 exempt and 500 taxable. This branch
                        ' does not look at the annual accumulated exemption and does not add to
                        ' EXEN.
                        If UMA_15 > uCONCEPTOS("21").Total Then
                            uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                            uCONCEPTOS("PGR1").Total += uCONCEPTOS("21").Total - UMA_15
                            uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        Else
                            uCONCEPTOS("EX21").Total = UMA_15
                            uCONCEPTOS("21").Exento = UMA_15
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        End If
                    End If
                End If
            Else 'no se capturó
                ' Company 003 uses the anniversary rule only for category C; for any other
                ' category of that company, nothing is computed here.
                If uTRABAJADOR.ClaveCompania.Trim = "003" And uTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(uTRABAJADOR, uPERIODO, uCONCEPTOS, uCONCEPTOSANUALES)
                End If
                ' For other companies the TipoPrimaVacacional parameter picks the rule: P for
                ' proportional, A for anniversary, C for captured. Any other value leaves concept
                ' 21 untouched.
                If uTRABAJADOR.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(uTRABAJADOR, uPERIODO, uCONCEPTOS, uCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(uTRABAJADOR, uPERIODO, uCONCEPTOS, uCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(uTRABAJADOR, uPERIODO, uCONCEPTOS, uCONCEPTOSANUALES)
                    End If
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium proportional to the period's vacation pay. Captured values are tried in
    ''' order: Cap1 as days, Cap2 as an amount, Cap3 as a percentage of 20 plus 20A. Without
    ''' capture, f_pvaca percent of 20 plus 20A is used. The exempt part is then limited by what
    ''' remains of the yearly ceiling in the annual collection, or by the ceiling per payment when
    ''' there is none. Concepts 20 and 20A must be computed first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim uCONCEPTO As CLS_CONCEPTO
            Dim EXENTO_ANUAL As Double
            Dim UMA_15 As Double = IIf(uCONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            If uCONCEPTOS("21").Capturado = True Then
                If uCONCEPTOS("21").Cap1 <> 0 Then
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap1 * uTRABAJADOR.SueldoDiario * (uTRABAJADOR.f_pvaca / 100)
                ElseIf uCONCEPTOS("21").Cap2 <> 0 Then
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap2
                ElseIf uCONCEPTOS("21").Cap3 <> 0 Then
                    ' Example: 20 = 3000, 20A = 263.01 and Cap3 = 25 give 3263.01 × 0.25 ≈ 815.75.
                    uCONCEPTOS("21").Total = (uCONCEPTOS("20").Total + uCONCEPTOS("20A").Total) * (uCONCEPTOS("21").Cap3 / 100)
                Else
                    uCONCEPTOS("21").Total = 0
                End If

            Else
                uCONCEPTOS("21").Total = (uCONCEPTOS("20").Total + uCONCEPTOS("20A").Total) * (uTRABAJADOR.f_pvaca / 100)
                ' Cap1 records the vacation days behind the premium: the captured days of 20 plus
                ' the factor of 20A.
                uCONCEPTOS("21").Cap1 = uCONCEPTOS("20").Cap1 + uCONCEPTOS("20A").Cap1
            End If

            ' With an annual collection the ceiling is yearly, and the EX21 already exempted this
            ' year is subtracted from it.
            If Not uCONCEPTOSANUALES Is Nothing Then

                uCONCEPTO = uCONCEPTOSANUALES("EX21")
                ' In the first period of the year nothing has been exempted yet, so the full
                ' ceiling is available.
                If uPERIODO.IsAnioInicio = True Then
                    EXENTO_ANUAL = UMA_15

                Else

                    ' When the accumulated amount equals the ceiling (compared as text), no
                    ' exemption remains.
                    If UMA_15.ToString = uCONCEPTO.AcumuladoAnual.ToString Then
                        EXENTO_ANUAL = 0
                    Else
                        EXENTO_ANUAL = UMA_15 - uCONCEPTO.AcumuladoAnual


                    End If
                End If
                ' An accumulation above the ceiling is clamped, so the remaining exemption never
                ' goes negative.
                If EXENTO_ANUAL < 0 Then EXENTO_ANUAL = 0

                ' Example: ceiling 1500 with 1200 already exempted leaves 300; a premium of 815.75
                ' then gets Exento 300 and Gravado 515.75. A premium below the remaining amount is
                ' fully exempt.
                If EXENTO_ANUAL > uCONCEPTOS("21").Total Then
                    uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                Else
                    If EXENTO_ANUAL > 0 Then
                        uCONCEPTOS("EX21").Total = EXENTO_ANUAL
                        uCONCEPTOS("21").Exento = EXENTO_ANUAL
                        uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                    Else
                        uCONCEPTOS("EX21").Total = 0
                        uCONCEPTOS("21").Exento = 0
                        uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento

                    End If
                End If
            Else

                ' Without annual data the ceiling applies to this payment alone; a negative Total
                ' falls to the else branch.
                If UMA_15 > uCONCEPTOS("21").Total And uCONCEPTOS("21").Total >= 0 Then
                    uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                    uCONCEPTOS("PGR1").Total += uCONCEPTOS("21").Total - uCONCEPTOS("EX21").Total
                    uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                Else
                    uCONCEPTOS("EX21").Total = UMA_15
                    uCONCEPTOS("21").Exento = UMA_15
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                End If
            End If
            ' Runs on every path, including when EX21 ended at zero.
            uCONCEPTOS("EXEN").Total += uCONCEPTOS("EX21").Total 'Acumulado de exento
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium paid once a year at the work anniversary. Company 003 with category S is
    ''' redirected to the proportional rule. Otherwise the premium is paid only in the period chosen
    ''' by Frecuencia_PrimaVac, and only when the anniversary in the fiscal year falls inside that
    ''' window and the hire date lies before it. The exempt split follows the same annual or
    ''' per-payment ceiling as the proportional rule.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim uCONCEPTO As CLS_CONCEPTO
            Dim drFactores() As System.Data.DataRow
            Dim factorVac As Integer = 0
            Dim Dias_calc As Integer
            Dim EX21_ANUAL As Double
            Dim UMA_15_anual As Double
            Dim factorPrim As Integer = 0
            Dim fx As String
            Dim fecha_inicio, fecha_fin As Date
            Dim n As Double
            Dim Primera As Boolean = False

            If uTRABAJADOR.ClaveCompania.Trim = "003" And uTRABAJADOR.CategoriaFactor = "S" Then

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(uTRABAJADOR, uPERIODO, uCONCEPTOS, uCONCEPTOSANUALES)
            Else
                UMA_15_anual = IIf(uCONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A hire date left empty falls back to the registration date FechaAlta.
                Dim fecha3 As Date = IIf(uTRABAJADOR.FechaIngreso = Nothing, uTRABAJADOR.FechaAlta, uTRABAJADOR.FechaIngreso)

                ''VERIFICAMOS SI ES AÑO BISIESTO.. SI NO LO ES.. 
                If uPERIODO.IsBisiesto = False And fecha3.Day.ToString = "29" And fecha3.Month.ToString = "2" Then
                    ' A hire date on 29 February has no anniversary in a non-leap period year, so
                    ' it is moved to 28 February.
                    fecha3 = fecha3.AddDays(-1)
                End If

                ' Anniversary in the period's fiscal year, built as day/month/year text and
                ' converted when it is compared with the window dates.
                fx = fecha3.Day.ToString & "/" & fecha3.Month.ToString & "/" & uPERIODO.Ejercicio.ToString.Trim


                ' PA: the window is the period itself, and every period qualifies.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fecha_inicio = uPERIODO.FechaInicial
                    fecha_fin = uPERIODO.FechaFinal
                    Primera = True
                End If
                ' IM and FM: the window is the whole accumulation month, but the premium is paid
                ' only in the month's first period (IM) or last period (FM), so it is not repeated
                ' across the month.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    fecha_inicio = "1/" & uPERIODO.MesAcumula & "/" & uPERIODO.Ejercicio
                    fecha_fin = uPERIODO.Dias_Mes & "/" & uPERIODO.MesAcumula & "/" & uPERIODO.Ejercicio
                    If uPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        Primera = True
                    End If
                    If uPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        Primera = True
                    End If


                End If


                factorVac = uTRABAJADOR.f_vaca
                factorPrim = uTRABAJADOR.f_pvaca
                ' Outside the window, or in a period not flagged by Primera, concept 21 is left as
                ' it was and no exempt split is made.
                If Primera = True And fecha3 < fecha_inicio And fecha_inicio <= fx And fecha_fin >= fx Then
                    n = DateDiff(DateInterval.Day, fecha3, uPERIODO.FechaInicial.AddMonths(-2)) / 365
                    n = Decimal.Truncate(n)

                    n = n + 1
                    ' Example: f_vaca = 12, SueldoDiario = 500 and f_pvaca = 25 give 12 × 500 ×
                    ' 0.25 = 1500.
                    uCONCEPTOS("21").Total = factorVac * uTRABAJADOR.SueldoDiario * (factorPrim / 100)

                    uCONCEPTOS("21").Cap1 = factorVac

                    If uTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company 009, Cap3 keeps the yearly premium spread per day, and the
                        ' total is rebuilt from it and a day count.
                        uCONCEPTOS("21").Cap3 = uCONCEPTOS("21").Total / 365
                        ' CARGOS CREADOS EL 16 DE ENERO 2014
                        dias_calc = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha3.Day.ToString & "/" & fecha3.Month.ToString & "/" & DateTime.Now.Year)) And mPERIODO.FechaFinal >= CDate(fecha3.Day.ToString & "/" & fecha3.Month.ToString & "/" & DateTime.Now.Year)
                        uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap3 * dias_calc

                    End If
                    'continuamos con el proceso de anualidades
                    If Not uCONCEPTOSANUALES Is Nothing Then


                        uCONCEPTO = uCONCEPTOSANUALES("EX21")

                        ' At the start of the year the full ceiling is available; later it is
                        ' reduced by the annual EX21 accumulation.
                        If uPERIODO.IsAnioInicio = True Then
                            EX21_ANUAL = UMA_15_anual


                        Else

                            ' Same text comparison as the proportional rule: an exhausted ceiling
                            ' leaves nothing exempt.
                            If UMA_15_anual.ToString.Trim = uCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                EX21_ANUAL = 0
                            Else
                                EX21_ANUAL = UMA_15_anual - uCONCEPTO.AcumuladoAnual

                            End If
                        End If
                        If EX21_ANUAL < 0 Then EX21_ANUAL = 0

                        ' Exento is the lesser of the premium and the remaining yearly ceiling; a
                        ' zero remainder makes the whole premium taxable.
                        If EX21_ANUAL > uCONCEPTOS("21").Total Then
                            uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                            uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        ElseIf EX21_ANUAL > 0 Then
                            uCONCEPTOS("EX21").Total = EX21_ANUAL
                            uCONCEPTOS("21").Exento = EX21_ANUAL
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        ElseIf EX21_ANUAL = 0 Then
                            uCONCEPTOS("EX21").Total = 0
                            uCONCEPTOS("21").Exento = 0
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        End If
                    Else
                        ' Without annual data the ceiling applies per payment, as in the
                        ' proportional rule.
                        If UMA_15_anual > uCONCEPTOS("21").Total And uCONCEPTOS("21").Total >= 0 Then
                            'pagos excentos....
                            uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                            uCONCEPTOS("PGR1").Total += uCONCEPTOS("21").Total - uCONCEPTOS("EX21").Total
                            uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        Else
                            uCONCEPTOS("EX21").Total = UMA_15_anual
                            uCONCEPTOS("21").Exento = UMA_15_anual
                            uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                        End If
                    End If


                End If

                ' Adds EX21 to EXEN for every worker not redirected to the proportional rule; that
                ' rule does its own addition, so nothing is counted twice.
                uCONCEPTOS("EXEN").Total += uCONCEPTOS("EX21").Total 'Acumulado de exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium from captured values only. Cap1 counts as days paid at the daily salary
    ''' times f_pvaca percent, which is also stored in Cap2; otherwise Cap3 is taken as the amount.
    ''' Without capture the existing Total is kept and only the exempt split is recomputed, using
    ''' the remaining annual ceiling when an annual collection is passed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim uCONCEPTO As CLS_CONCEPTO
            Dim UMA_15 As Double = IIf(uCONCEPTOS("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim EXENTO_ANUAL As Double

            If uCONCEPTOS("21").Capturado = True Then
                If uCONCEPTOS("21").Cap1 <> 0 Then
                    uCONCEPTOS("21").Cap2 = uTRABAJADOR.f_pvaca
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap1 * uTRABAJADOR.SueldoDiario * (uCONCEPTOS("21").Cap2 / 100) ''
                Else
                    uCONCEPTOS("21").Total = uCONCEPTOS("21").Cap3
                End If
            End If
            If Not uCONCEPTOSANUALES Is Nothing Then

                uCONCEPTO = uCONCEPTOSANUALES("EX21")
                If uPERIODO.IsAnioInicio = True Then
                    EXENTO_ANUAL = UMA_15

                Else
                    ' No text equality test is made here; an accumulated amount at or above the
                    ' ceiling is clamped to zero below.
                    EXENTO_ANUAL = UMA_15 - uCONCEPTO.AcumuladoAnual

                End If
                If EXENTO_ANUAL < 0 Then EXENTO_ANUAL = 0

                If EXENTO_ANUAL > uCONCEPTOS("21").Total Then
                    uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                Else
                    If EXENTO_ANUAL > 0 Then
                        uCONCEPTOS("EX21").Total = EXENTO_ANUAL
                        uCONCEPTOS("21").Exento = EXENTO_ANUAL
                        uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                    Else
                        uCONCEPTOS("EX21").Total = 0
                        uCONCEPTOS("21").Exento = 0
                        uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento

                    End If
                End If
            Else
                ' The fully exempt case of the per-payment branch requires a strictly positive
                ' Total.
                If UMA_15 > uCONCEPTOS("21").Total And uCONCEPTOS("21").Total > 0 Then
                    uCONCEPTOS("EX21").Total = uCONCEPTOS("21").Total
                    uCONCEPTOS("PGR1").Total += uCONCEPTOS("21").Total - UMA_15
                    uCONCEPTOS("21").Exento = uCONCEPTOS("21").Total
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                Else
                    uCONCEPTOS("EX21").Total = UMA_15
                    uCONCEPTOS("21").Exento = UMA_15
                    uCONCEPTOS("21").Gravado = uCONCEPTOS("21").Total - uCONCEPTOS("21").Exento
                End If
            End If
            uCONCEPTOS("EXEN").Total += uCONCEPTOS("EX21").Total 'Acumulado de exento


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Premium for vacations of a previous year (21A). The captured Cap1 is the amount, fully
    ''' taxable and added to PGR1; without capture the existing Total is kept.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If uCONCEPTOS("21A").Capturado = True Then
                uCONCEPTOS("21A").Total = uCONCEPTOS("21A").Cap1
            End If
            uCONCEPTOS("PGR1").Total += uCONCEPTOS("21A").Total
            uCONCEPTOS("21A").Exento = 0
            uCONCEPTOS("21A").Gravado = uCONCEPTOS("21A").Total - uCONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus (22): the first non-zero of Cap1, Cap2 and Cap3 becomes the Total, since
    ''' comparing a number with Nothing compares it with zero. When all three are zero, the Total
    ''' keeps its prior value. The bonus is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If uCONCEPTOS("22").Cap1 <> Nothing Then
                uCONCEPTOS("22").Total = uCONCEPTOS("22").Cap1
            ElseIf uCONCEPTOS("22").Cap2 <> Nothing Then
                uCONCEPTOS("22").Total = uCONCEPTOS("22").Cap2
            ElseIf uCONCEPTOS("22").Cap3 <> Nothing Then
                uCONCEPTOS("22").Total = uCONCEPTOS("22").Cap3
            End If

            uCONCEPTOS("PGR1").Total += uCONCEPTOS("22").Total
            uCONCEPTOS("22").Exento = 0
            uCONCEPTOS("22").Gravado = uCONCEPTOS("22").Total - uCONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gratification (23): a captured Cap1 is the amount; it is fully taxable and added to PGR1
    ''' even when not captured.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If uCONCEPTOS("23").Capturado = True Then
                uCONCEPTOS("23").Total = uCONCEPTOS("23").Cap1
            End If
            uCONCEPTOS("PGR1").Total += uCONCEPTOS("23").Total
            uCONCEPTOS("23").Exento = 0
            uCONCEPTOS("23").Gravado = uCONCEPTOS("23").Total - uCONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overpayment discount (24): the captured Cap1 is stored with its sign reversed, so 200
    ''' becomes -200. It is not added to PGR1, and Gravado takes the negative value.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            uCONCEPTOS = mCONCEPTOS
            If uCONCEPTOS("24").Capturado = True Then
                uCONCEPTOS("24").Total = uCONCEPTOS("24").Cap1 * -1
            End If

            uCONCEPTOS("24").Exento = 0
            uCONCEPTOS("24").Gravado = uCONCEPTOS("24").Total - uCONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive (25): the same first-non-zero selection as the productivity bonus, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If uCONCEPTOS("25").Cap1 <> Nothing Then
                uCONCEPTOS("25").Total = uCONCEPTOS("25").Cap1
            ElseIf uCONCEPTOS("25").Cap2 <> Nothing Then
                uCONCEPTOS("25").Total = uCONCEPTOS("25").Cap2
            ElseIf uCONCEPTOS("25").Cap3 <> Nothing Then
                uCONCEPTOS("25").Total = uCONCEPTOS("25").Cap3
            End If

            uCONCEPTOS("PGR1").Total += uCONCEPTOS("25").Total
            uCONCEPTOS("25").Exento = 0
            uCONCEPTOS("25").Gravado = uCONCEPTOS("25").Total - uCONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Rent allowance (27): the captured Cap1 is a monthly amount prorated by the days counted in
    ''' the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim uCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uPERIODO As CLS_PERIODO = mPERIODO
            Dim uTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim TX As Double
            Dim diasMes As Integer = System.DateTime.DaysInMonth(Year(uPERIODO.FechaInicial), Month(uPERIODO.FechaInicial))


            ' Counted days are DVIG, DVAC, SEPD and DPEND; the next step subtracts DIASF, DIASP
            ' and DIASS from them.
            TX = uCONCEPTOS("DVIG").Total + uCONCEPTOS("DVAC").Total + uCONCEPTOS("SEPD").Total + uCONCEPTOS("DPEND").Total

            'restar ausentismos
            TX -= uCONCEPTOS("DIASF").Total + uCONCEPTOS("DIASP").Total + uCONCEPTOS("DIASS").Total

            ' Divisor is 30 for company 008, 15 for category C, and otherwise the days in the
            ' month of the period start. Example: Cap1 = 3000 with 15 counted days gives 3000/31 ×
            ' 15 ≈ 1451.61 in a 31-day month, or 3000 for category C.
            If uCONCEPTOS("27").Capturado = True Then
                If uTRABAJADOR.ClaveCompania.Trim = "008" Then
                    uCONCEPTOS("27").Total = (uCONCEPTOS("27").Cap1 / 30) * TX
                Else
                    If uTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        uCONCEPTOS("27").Total = (uCONCEPTOS("27").Cap1 / 15) * TX
                    Else
                        uCONCEPTOS("27").Total = (uCONCEPTOS("27").Cap1 / diasMes) * TX
                    End If

                End If
            End If
            ' Added to PGR1 even when not captured, using the existing Total.
            uCONCEPTOS("PGR1").Total += uCONCEPTOS("27").Total
            uCONCEPTOS("27").Exento = 0
            uCONCEPTOS("27").Gravado = uCONCEPTOS("27").Total - uCONCEPTOS("27").Exento

        Catch ex As Exception

            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)

        End Try
    End Function

#End Region

End Class
End Namespace
