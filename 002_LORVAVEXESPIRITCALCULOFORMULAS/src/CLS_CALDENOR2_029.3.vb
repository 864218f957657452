' Computes payroll amounts for vacation pay, proportional vacation accrual, the vacation premium
' and several perceptions that come from captured values. Each method writes Total, Exento and
' Gravado into the concept collection it is given, and most of them add their total to "PGR1".
' p_21_PRIMA_VACACIONAL_ uses the captured premium when "21" is captured. Otherwise it picks the
' proportional, anniversary or captured variant by company key and gPARAMS02.TipoPrimaVacacional,
' and those variants add the exempt part to "EXEN". The proportional variant reads the "20" and
' "20A" totals, so those concepts should already be computed. Each method catches its own errors
' and shows them in a message box, so a failure can leave concepts partly updated.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.CFG_CRYSTAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS


#Region "codigo generado"
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO
    ''' <summary>
    ''' Vacation pay. Captured days (Cap1) are multiplied by the daily wage, or the captured amount
    ''' Cap2 is used when Cap1 is zero. When "20" is not captured, the amount comes from the "DVAC"
    ''' days total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim T = mTRABAJADOR
            Dim C = mCONCEPTOS

            ' Example: Cap1 = 3 and SueldoDiario = 500 give Total = 1500. "DVAC".Cap1 is then set
            ' to 3, so the days concept matches the captured days.
            If C.Item("20").Capturado Then
                If C.Item("20").Cap1 <> 0 Then
                    C.Item("20").Total = C.Item("20").Cap1 * T.SueldoDiario
                    C.Item("DVAC").Cap1 = C.Item("20").Cap1
                Else
                    C.Item("20").Total = C.Item("20").Cap2
                End If
            Else
                ' When "20" is not captured and "DVAC" is zero or negative, Total keeps whatever
                ' value it already had.
                If C.Item("DVAC").Total > 0 Then
                    C.Item("20").Total = T.SueldoDiario * C.Item("DVAC").Total
                    C.Item("20").Cap1 = C.Item("DVAC").Total
                End If
            End If
            ' Runs on every path, including a zero total, so "PGR1" always receives this concept's
            ' current total.
            C.Item("PGR1").Total += C.Item("20").Total

            ' Vacation pay is treated as fully taxable: Exento is 0, so Gravado equals Total.
            C.Item("20").Exento = 0
            C.Item("20").Gravado = C.Item("20").Total - _
                                        C.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation accrual. The annual vacation days for the worker's type and seniority
    ''' are turned into a per-day factor, and that factor is applied to the days paid in this
    ''' period.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim T = mTRABAJADOR
            Dim P = mPERIODO

            Dim D As Integer = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
            Dim MesTrab As Integer = 0

            ' One extra day is counted only when all five conditions hold: the month of the period
            ' start has 31 days, the period category starts with "Q", the period is a month end,
            ' the worker type starts with "C" and PagoConfianza is set.
            If D = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin = True And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MesTrab = 1
            End If

            ' Completed years plus one. A hire in December with a period ending the next
            ' January gives 0 + 1 = 1.
            Dim Antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the integration table by worker type and seniority. Single quotes in the
            ' type are doubled so they cannot break the DataTable.Select filter expression.
            Dim FilasTI As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & Antig & "'")
            Dim DiasVacsTI As Integer = 0
            Dim FactorAnual As Double = 0
            Dim PorcentajeTI As Double = 0

            ' When no row matches, the factor stays 0, so both "20A".Total and "21".Cap1 end up 0.
            If FilasTI.Length > 0 Then
                DiasVacsTI = FilasTI(0).Item("dias_vacaciones")
                PorcentajeTI = FilasTI(0).Item("porcentaje_prima")
                ' Example: 12 vacation days give a factor of 12 / 365 ≈ 0.032877.
                FactorAnual = DiasVacsTI / 365
            End If

            ' Marks "21" as captured with the factor as Cap1. A later call to
            ' p_21_PRIMA_VACACIONAL_ then takes its captured branch and computes Cap1 ×
            ' SueldoDiario × f_pvaca / 100.
            C.Item("21").Cap1 = FactorAnual
            C.Item("21").Capturado = True
            C.Item("20A").Cap1 = FactorAnual
            ' Example: factor 0.032877, DNOM 15, DPEND 0 and MesTrab 1 give 16 days. With a daily
            ' wage of 400 this is 0.032877 × 16 × 400 ≈ 210.41.
            C.Item("20A").Total = FactorAnual * (C.Item("DNOM").Total + C.Item("DPEND").Total + MesTrab) * T.SueldoDiario
            C.Item("20A").Exento = 0
            ' Fully taxable. Unlike "20", this total is not added to "PGR1" here.
            C.Item("20A").Gravado = C.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the vacation premium. A captured "21" is computed in place. Otherwise the
    ''' work is routed to one of the variant methods below.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim CA = mCONCEPTOSANUALES

            ' The exempt limit is 15 times the daily UMA when Exento_UMA is set, and 15 times the
            ' daily minimum wage otherwise. Example: a daily UMA of 100 gives 1500.
            Dim TopeExentoUMA As Double = IIf(C.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If C.Item("21").Capturado Then
                ' Verificar si el sueldo esta capturado diario o proporcional
                If C.Item("21").Cap1 <> 0 Then
                    ' Captured days × daily wage × premium percentage. Example: 10 × 400 × 25 /
                    ' 100 = 1000.
                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf C.Item("21").Cap2 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap2
                Else
                    C.Item("21").Total = 0
                End If

                ' "EX21" is reset first, so a zero premium leaves no exempt amount behind. With a
                ' zero total, the Exento and Gravado of "21" are not touched.
                C.Item("EX21").Total = 0

                If C.Item("21").Total <> 0 Then
                    ' Example with a limit of 1500: a premium of 1000 is fully exempt with Gravado
                    ' 0. A premium of 2000 gives Exento 1500 and Gravado 500.
                    If TopeExentoUMA > C.Item("21").Total Then
                        C.Item("EX21").Total = C.Item("21").Total
                        C.Item("PGR1").Total += C.Item("21").Total - TopeExentoUMA
                        C.Item("21").Exento = C.Item("21").Total
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    Else
                        C.Item("EX21").Total = TopeExentoUMA
                        C.Item("21").Exento = TopeExentoUMA
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    End If
                End If
            Else

                ' Company "003" is handled only here and only for factor category "C". The
                ' anniversary method sends "003" with category "S" on to the proportional method,
                ' and other "003" categories get no premium from this routing.
                If T.ClaveCompania.Trim = "003" And T.CategoriaFactor.Trim = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, CA)
                End If

                If (T.ClaveCompania.Trim <> "003") Then
                    ' Any TipoPrimaVacacional value other than "P", "A" or "C" leaves the premium
                    ' uncomputed.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, CA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, CA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, C, CA)
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium based on the vacation amounts already computed for "20" and "20A". The
    ''' exempt part is limited by what remains of the annual allowance when annual accumulations are
    ''' supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim CA = mCONCEPTOSANUALES
            Dim CONC As CLS_CONCEPTO
            Dim DiasVac As Double

            Dim TopeExentoUMA As Double = IIf(C.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A captured Cap3 is a percentage of the combined vacation totals. Example: (1500 +
            ' 210) × 25 / 100 = 427.5.
            If C.Item("21").Capturado Then
                ' Verificar si el sueldo esta capturado diario o proporcional
                If C.Item("21").Cap1 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf C.Item("21").Cap2 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap2
                ElseIf C.Item("21").Cap3 <> 0 Then
                    C.Item("21").Total = (C.Item("20").Total + C.Item("20A").Total) * (C.Item("21").Cap3 / 100)
                Else
                    C.Item("21").Total = 0
                End If
            Else
                ' When not captured, the worker's premium percentage is applied to "20" + "20A",
                ' and Cap1 records the sum of both concepts' Cap1 values.
                C.Item("21").Total = (C.Item("20").Total + C.Item("20A").Total) * (T.f_pvaca / 100)
                C.Item("21").Cap1 = C.Item("20").Cap1 + C.Item("20A").Cap1
            End If
            ' The remaining annual exemption is the limit minus the "EX21" annual accumulation. At
            ' year start (IsAnioInicio) the full limit applies. Example: limit 1500, accumulated
            ' 1000 and premium 800 give Exento 500 and Gravado 300.
            If Not (CA Is Nothing) Then
                CONC = CA.Item("EX21")
                Dim Regreso As Boolean = P.IsAnioInicio ' Regrezar es Verdadero si es Enero

                If Regreso Then
                    DiasVac = TopeExentoUMA
                Else
                    ' When the limit and the accumulation have the same text form, nothing
                    ' remains; otherwise the difference is used.
                    If TopeExentoUMA.ToString = CONC.AcumuladoAnual.ToString Then
                        DiasVac = 0
                    Else
                        DiasVac = TopeExentoUMA - CONC.AcumuladoAnual
                    End If
                End If

                ' Clamped at zero for the case where the accumulation already exceeds the limit.
                If DiasVac < 0 Then DiasVac = 0

                ' Three outcomes: the premium fits inside the remaining allowance (fully exempt),
                ' it is partly exempt up to the remainder, or nothing remains (fully taxable).
                If DiasVac > C.Item("21").Total Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    If DiasVac > 0 Then
                        C.Item("EX21").Total = DiasVac
                        C.Item("21").Exento = DiasVac
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    Else
                        C.Item("EX21").Total = 0
                        C.Item("21").Exento = 0
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    End If
                End If

            Else ' Se calcula el proporcional
                ' Without annual data, the exempt part is compared against the full limit for this
                ' period only.
                If TopeExentoUMA > C.Item("21").Total And C.Item("21").Total > 0 Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("PGR1").Total += C.Item("21").Total - TopeExentoUMA
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    C.Item("EX21").Total = TopeExentoUMA
                    C.Item("21").Exento = TopeExentoUMA
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                End If
            End If

            ' Adds "EX21" to "EXEN" every time this method runs, so each call adds to the
            ' accumulator again.
            C.Item("EXEN").Total += C.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium. It is paid only in the calculation window that contains the worker's
    ''' hiring anniversary in the fiscal year, as set by Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim CA = mCONCEPTOSANUALES
            Dim CONC As CLS_CONCEPTO

            Dim M As Integer = 0

            Dim DiasVac As Double
            Dim DiasExentoVac As Double
            Dim AntigVac As Integer
            Dim Cadena As String
            Dim FechaInicio As DateTime
            Dim FechaFin As DateTime
            Dim Calcular As Boolean = False

            ' Delegates to the proportional method, which updates "EXEN" itself. This branch
            ' therefore skips the "EXEN" addition below.
            If T.ClaveCompania.Trim = "003" And T.CategoriaFactor = "S" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, CA)
            Else
                ' Verificar si el sueldo esta capturado diario o proporcional
                DiasExentoVac = IIf(C.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Uses FechaIngreso when it is set and falls back to FechaAlta otherwise.
                Dim FechaIng As Date = IIf(T.FechaIngreso = Nothing, T.FechaAlta, T.FechaIngreso)

                ' Bisiesto 29-02 March 1 así
                If P.IsBisiesto = False Then
                    ' A 29 February hire is moved back one day to 28 February in non-leap periods.
                    ' This keeps the day/month/year anniversary text built below a real date for
                    ' CDate.
                    If FechaIng.Day.ToString = "29" And FechaIng.Month.ToString = "2" Then
                        FechaIng = FechaIng.AddDays(-1)
                    End If
                End If

                ' Fecha de cumpleaños del trabajador
                Cadena = FechaIng.Day.ToString & "/" & FechaIng.Month.ToString & "/" & P.Ejercicio.ToString.Trim

                ' "PA" uses the period's own start and end dates as the window, and the premium is
                ' always eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then

                    FechaInicio = P.FechaInicial
                    FechaFin = P.FechaFinal
                    Calcular = True
                End If

                ' Cuando es en la primera o segunda quincena 
                ' hay que revisar que se este en el mes adecuado
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    ' "IM" and "FM" use the whole accumulation month as the window. The dates are
                    ' built as day/month/year text, so parsing depends on the culture reading the
                    ' day first.
                    FechaInicio = CDate("1/" & P.MesAcumula & "/" & P.Ejercicio)
                    FechaFin = CDate(P.Dias_Mes & "/" & P.MesAcumula & "/" & P.Ejercicio)

                    ' "IM" computes only in the period flagged as month start, and "FM" only in
                    ' the period flagged as month end.
                    If P.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Calcular = True
                    If P.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Calcular = True

                End If

                M = T.f_vaca
                Dim MPV As Integer = T.f_pvaca

                ' Requires a hire date before the window start and an anniversary inside the
                ' window. Example: hired 10/03/2015, fiscal year 2024 and a "PA" period from 01/03
                ' to 15/03/2024 put the anniversary 10/03/2024 inside the window, so the premium
                ' is computed.
                If Calcular = True And FechaIng < FechaInicio And FechaInicio <= CDate(Cadena) And FechaFin >= CDate(Cadena) Then

                    DiasVac = DateDiff(DateInterval.Day, FechaIng, P.FechaInicial.AddMonths(-2)) / 365
                    DiasVac = Decimal.Truncate(DiasVac)
                    DiasVac = DiasVac + 1

                    ' Vacation days (f_vaca) × daily wage × premium percentage. Example: 12 × 400
                    ' × 25 / 100 = 1200. Cap1 keeps the days.
                    C.Item("21").Total = M * T.SueldoDiario * (MPV / 100)
                    C.Item("21").Cap1 = M

                    ' For company "009", Cap3 holds the premium divided by 365, and Total is
                    ' rebuilt as Cap3 × AntigVac.
                    If T.ClaveCompania.Trim = "009" Then
                        C.Item("21").Cap3 = C.Item("21").Total / 365
                        AntigVac = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaIng.Day.ToString & "/" & FechaIng.Month.ToString & "/" & Date.Now.Year)) And CInt(P.FechaFinal >= CDate(FechaIng.Day.ToString & "/" & FechaIng.Month.ToString & "/" & Date.Now.Year))
                        C.Item("21").Total = C.Item("21").Cap3 * AntigVac
                    End If

                    ' Uses the same remaining-annual-allowance rule as the proportional method,
                    ' starting from the full 15-day limit.
                    If Not CA Is Nothing Then
                        CONC = CA.Item("EX21")
                        Dim Regreso As Boolean = P.IsAnioInicio ' Regrezar es Verdadero si es Enero

                        If Regreso Then
                            DiasExentoVac = DiasExentoVac
                        Else
                            If DiasExentoVac.ToString.Trim = CONC.AcumuladoAnual.ToString.Trim Then
                                DiasExentoVac = 0
                            Else
                                DiasExentoVac = DiasExentoVac - CONC.AcumuladoAnual
                            End If
                        End If

                        ' Clamped at zero when the accumulation exceeds the limit.
                        If DiasExentoVac < 0 Then DiasExentoVac = 0

                        ' The premium fits in the remaining allowance, so all of it is exempt.
                        If DiasExentoVac > C.Item("21").Total Then
                            C.Item("EX21").Total = C.Item("21").Total
                            C.Item("21").Exento = C.Item("21").Total
                            C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento

                        Else
                            ' The allowance is only partly available, so the remainder is exempt
                            ' and the rest is taxable.
                            If DiasExentoVac > 0 Then
                                C.Item("EX21").Total = DiasExentoVac
                                C.Item("21").Exento = DiasExentoVac
                                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento

                            ElseIf DiasExentoVac = 0 Then

                                C.Item("EX21").Total = 0
                                C.Item("21").Exento = 0
                                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                            End If
                        End If
                    Else ' Se calcula el proporcional
                        ' Without annual data, the premium is compared against the full limit for
                        ' this period alone.
                        If DiasExentoVac > C.Item("21").Total And C.Item("21").Total > 0 Then
                            C.Item("EX21").Total = DiasExentoVac
                            C.Item("PGR1").Total += C.Item("21").Total - DiasExentoVac
                            C.Item("21").Exento = DiasExentoVac
                            C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                        Else
                            C.Item("EX21").Total = C.Item("21").Total
                            C.Item("21").Exento = C.Item("21").Total
                            C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                        End If

                    End If
                End If
                ' Runs whether or not the premium was computed above, so when the anniversary
                ' falls outside the window, the current "EX21" total is still added to "EXEN".
                C.Item("EXEN").Total += C.Item("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium taken from captured values only. When "21" is not captured, its Total is left as it
    ''' was and only the exemption split below is recomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim CA = mCONCEPTOSANUALES
            Dim CONC As CLS_CONCEPTO


            ' Verificar si el sueldo esta capturado diario o proporcional
            Dim DiasExentoVac As Double = IIf(C.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If C.Item("21").Capturado Then
                ' With captured days, any captured Cap2 is replaced by the worker's premium
                ' percentage. Example: 10 days × 400 × 25 / 100 = 1000. Without days, Cap3 is used
                ' directly as the amount.
                If C.Item("21").Cap1 <> 0 Then
                    ' Siempre debe ser mas el Sueldo Diario que el Factor de prima vacaacional
                    C.Item("21").Cap2 = T.f_pvaca

                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (C.Item("21").Cap2 / 100)
                Else
                    C.Item("21").Total = C.Item("21").Cap3
                End If
            End If
            If Not (CA Is Nothing) Then
                CONC = CA.Item("EX21")

                Dim DiasVac As Double

                Dim Regreso As Boolean = P.IsAnioInicio ' Regrezar es Verdadero si es Enero

                ' Unlike the other variants, there is no equality test on text here; the
                ' accumulation is simply subtracted and the result clamped below.
                If Regreso Then
                    DiasVac = DiasExentoVac
                Else
                    DiasVac = DiasExentoVac - (CONC.AcumuladoAnual)
                End If

                If DiasVac < 0 Then DiasVac = 0

                ' The premium fits in the remaining allowance, so all of it is exempt and "EX21"
                ' mirrors it.
                If DiasVac > C.Item("21").Total Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    If DiasVac > 0 Then
                        C.Item("EX21").Total = DiasVac
                        C.Item("21").Exento = DiasVac
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    Else
                        C.Item("EX21").Total = 0
                        C.Item("21").Exento = 0
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    End If
                End If
            Else
                ' Without annual data, the premium is compared against the full limit for this
                ' period alone.
                If DiasExentoVac > C.Item("21").Total And C.Item("21").Total > 0 Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("PGR1").Total += C.Item("21").Total - DiasExentoVac
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    C.Item("EX21").Total = DiasExentoVac
                    C.Item("21").Exento = DiasExentoVac
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                End If
            End If
            ' Adds this call's exempt amount to the "EXEN" accumulator.
            C.Item("EXEN").Total += C.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium from a previous fiscal year. It is the captured Cap1 amount, fully taxable, and
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS

            If C.Item("21A").Capturado Then
                C.Item("21A").Total = C.Item("21A").Cap1
            End If
            C.Item("PGR1").Total += C.Item("21A").Total
            C.Item("21A").Exento = 0
            C.Item("21A").Gravado = C.Item("21A").Total - C.Item("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first nonzero value among Cap1, Cap2 and Cap3, without checking Capturado. When all
    ''' three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS

            If C.Item("22").Cap1 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap1
            ElseIf C.Item("22").Cap2 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap2
            ElseIf C.Item("22").Cap3 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap3
            End If
            C.Item("PGR1").Total += C.Item("22").Total
            C.Item("22").Exento = 0
            C.Item("22").Gravado = C.Item("22").Total - C.Item("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 amount, fully taxable and added to "PGR1". When not captured, the existing
    ''' Total is used as is.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS

            If C.Item("23").Capturado Then
                C.Item("23").Total = C.Item("23").Cap1
            End If
            C.Item("PGR1").Total += C.Item("23").Total
            C.Item("23").Exento = 0
            C.Item("23").Gravado = C.Item("23").Total - C.Item("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 amount, fully taxable. Unlike the neighbouring concepts, it is not added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS

            If C.Item("24").Capturado Then
                C.Item("24").Total = C.Item("24").Cap1
            End If
            C.Item("24").Exento = 0
            C.Item("24").Gravado = C.Item("24").Total - C.Item("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule over Cap1 to Cap3 as "22". The result is fully taxable and
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS

            If C.Item("25").Cap1 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap1
            ElseIf C.Item("25").Cap2 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap2
            ElseIf C.Item("25").Cap3 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap3
            End If
            C.Item("PGR1").Total += C.Item("25").Total
            C.Item("25").Exento = 0
            C.Item("25").Gravado = C.Item("25").Total - C.Item("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent assistance. A captured amount is prorated by the days actually worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C = mCONCEPTOS
            Dim P = mPERIODO
            Dim T = mTRABAJADOR
            Dim D As Integer = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
            Dim DiasT As Double

            'Se toman todos los dias incluidos en las faltas para este punto Vac+DVigenciai
            DiasT = C.Item("DVIG").Total + C.Item("DVAC").Total + C.Item("SEPD").Total + C.Item("DPEND").Total
            DiasT -= C.Item("DIASF").Total + C.Item("DIASP").Total + C.Item("DIASS").Total

            If C.Item("27").Capturado Then
                ' The divisor is 30 for company "008", 15 for factor category "C", and otherwise
                ' the number of days in the month of the period start. Example: Cap1 3000 / 15 ×
                ' 14 = 2800.
                If T.ClaveCompania.Trim = "008" Then
                    C.Item("27").Total = (C.Item("27").Cap1 / 30) * DiasT
                Else
                    If T.CategoriaFactor.Trim = "C" Then
                        C.Item("27").Total = (C.Item("27").Cap1 / 15) * DiasT
                    Else
                        C.Item("27").Total = (C.Item("27").Cap1 / D) * DiasT
                    End If
                End If
            End If
            ' Added to "PGR1" even when not captured, using whatever Total the concept already
            ' holds.
            C.Item("PGR1").Total += C.Item("27").Total
            C.Item("27").Exento = 0
            C.Item("27").Gravado = C.Item("27").Total - C.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function
End Class
#End Region
