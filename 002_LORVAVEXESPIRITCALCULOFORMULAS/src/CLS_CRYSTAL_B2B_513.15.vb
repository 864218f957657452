' Computes a worker's vacation-related payroll concepts and several other earnings and deductions
' for one period. Each method reads and writes entries of a shared concept collection keyed by
' codes such as "20", "21", "DVAC", "PGR1" and "EXEN". Each fills a concept's Total, then sets
' Exento and Gravado so that Gravado is Total minus Exento. Most methods add their Total into
' "PGR1", and the vacation-premium variants add the exempt part to "EXEN". Order matters: the
' proportional premium reads the totals of "20" and "20A", and p_20A marks "21" as captured, so a
' later p_21_PRIMA_VACACIONAL_ takes its captured branch.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.COLLECTION
Imports LORVAVEX.DB.GENERICO

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO

    'VACACIONES
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 is read as a day count and priced at the daily wage, and the count
            ' is copied to DVAC.Cap1; otherwise Cap2 is taken as a fixed amount. Example: Cap1 6
            ' and SueldoDiario 500 give a Total of 3000, and DVAC.Cap1 becomes 6.
            If C("20").Capturado Then 'CAPTURADA
                If C("20").Cap1 <> 0.0 Then
                    C("20").Total = C("20").Cap1 * mT.SueldoDiario
                    C("DVAC").Cap1 = C("20").Cap1
                Else
                    C("20").Total = C("20").Cap2
                End If
            Else
                ' When not captured, the vacation days come from DVAC.Total; if that is zero or
                ' negative, Total keeps whatever value it already had.
                If C("DVAC").Total > 0.0 Then 'CALCULADA
                    C("20").Total = mT.SueldoDiario * C("DVAC").Total
                    C("20").Cap1 = C("DVAC").Total
                End If
            End If

            'ACUMULO EL CONCEPTO AL PGRAVADO (DE FORMA GENERICA)
            C("PGR1").Total += C("20").Total
            ' Vacation pay is fully taxable here: Exento is forced to 0, so Gravado always equals
            ' Total.
            C("20").Exento = 0.0
            C("20").Gravado = C("20").Total - C("20").Exento
        Catch EX As Exception
            MessageBox.Show("p_20_VACACIONES_: " & EX.Message)
        End Try
    End Function

    'Se Incluye la Formula que realiza cada 365 dias la acreditacion de vacaciones sin el calculo de prima de la NOMINA ANUAL
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim rows() As System.Data.DataRow
            Dim DiasAnios As Integer 'dias a proporcionar por cada 365 dias
            Dim PVac As Double
            Dim Variable As Double

            ' DiasPrimero is the day count of the month in which the period starts; only a 31-day
            ' month can add the extra day below.
            Dim DiasPrimero As Integer = DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            Dim Prima_Vaca As Integer = 0
            Dim Antig As Integer
            If DiasPrimero = 31 And Mid(mP.Categoria, 1, 1) = "Q" And mP.IsMesFin And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Prima_Vaca = 1
            End If

            ' Completed years plus one give the service year used as the antiguedad key. A hire
            ' in December and a period ending the next January yields 1.
            Antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the vacation days and premium percentage for this worker type and service
            ' year. Single quotes in the type are doubled so the DataTable filter expression stays
            ' valid.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antig & "'")
            DiasAnios = 0
            Variable = 0.0
            PVac = 0.0
            ' With no matching row, DiasAnios, Variable and PVac stay 0, so "20A" totals 0 and
            ' "21".Cap1 is set to 0.
            If rows.Length > 0 Then
                DiasAnios = CInt(rows(0)("dias_vacaciones"))
                Variable = CDbl(rows(0)("porcentaje_prima"))
                ' PVac is the vacation days earned per calendar day. Example: 12 days gives 12/365
                ' ≈ 0.032877.
                PVac = CDbl(DiasAnios / 365)
            End If

            ' Marking "21" as captured with Cap1 = PVac overwrites any user capture, and it makes
            ' p_21_PRIMA_VACACIONAL_ use its captured branch afterwards.
            C("21").Cap1 = PVac
            C("21").Capturado = True

            C("20A").Cap1 = PVac
            ' Payable days are DNOM plus DPEND plus the extra day, times the accrual rate, times
            ' the daily wage. Example: PVac 0.032877, 15 + 0 + 1 days and SueldoDiario 500 give
            ' about 263.01.
            C("20A").Total = PVac * (C("DNOM").Total + C("DPEND").Total + Prima_Vaca) * mT.SueldoDiario
            C("20A").Exento = 0.0
            C("20A").Gravado = C("20A").Total
        Catch EX As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & EX.Message)
        End Try
    End Function

    'Prima Vacacional
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The premium's exemption ceiling is 15 days of either the daily UMA or the minimum
            ' wage, chosen by the concept's Exento_UMA flag. Example: UMA_Diario 100 gives 1500.
            Dim ExentoUMA As Double =
                      CDbl(IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            ' In the captured path, Cap1 is a day count priced at the daily wage and the worker's
            ' f_pvaca percentage, and Cap2 is a fixed amount. Example: 6 days, wage 500 and 25%
            ' give 750.
            If C("21").Capturado Then 'Capturada
                If C("21").Cap1 <> 0.0 Then 'Prima Vacacional CAPTURADA EN %
                    C("21").Total = C("21").Cap1 * mT.SueldoDiario * (CDbl(mT.f_pvaca) / 100)
                ElseIf C("21").Cap2 <> 0.0 Then
                    C("21").Total = C("21").Cap2
                Else
                    C("21").Total = 0.0
                End If
                C("EX21").Total = 0.0
                If C("21").Total <> 0.0 Then
                    ' When the ceiling exceeds the premium, the whole premium is exempt. Otherwise
                    ' exactly the ceiling is exempt and the rest is taxed. Example: with a 1500
                    ' ceiling, 750 is fully exempt, while 2000 splits into 1500 exempt and 500
                    ' taxed.
                    If ExentoUMA > C("21").Total Then
                        C("EX21").Total = C("21").Total
                        C("PGR1").Total += (C("21").Total - ExentoUMA)
                        C("21").Exento = C("21").Total
                        C("21").Gravado = C("21").Total - C("21").Exento
                    Else
                        C("EX21").Total = ExentoUMA
                        C("21").Exento = ExentoUMA
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                End If
            Else
                ' When not captured, company "003" with factor category "C" always uses the
                ' anniversary rule. Other "003" categories get no premium computed from this
                ' method.
                If mT.ClaveCompania.Trim = "003" And mT.CategoriaFactor.Trim = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mT, mP, C, mA)
                End If
                ' Other companies dispatch on the TipoPrimaVacacional parameter. Any value other
                ' than "P", "A" or "C" leaves "21" untouched. Only the dispatched variants add to
                ' "EXEN"; the captured branch above does not.
                If mT.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, C, mA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mT, mP, C, mA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mT, mP, C, mA)
                    End If
                End If
            End If
        Catch EX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & EX.Message)
        End Try
    End Function

    'PRIMA VACACIONAL PROPORCIONAL
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim EX21 As Double
            Dim mConcepto As CLS_CONCEPTO
            Dim ExentoUMA As Double =
                      CDbl(IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            ' The captured path also accepts Cap3 as a percentage of the combined vacation totals
            ' of "20" and "20A". The first non-zero of Cap1, Cap2 and Cap3 wins.
            If C("21").Capturado Then 'Capturada
                If C("21").Cap1 <> 0.0 Then 'Prima Vacacional CAPTURADA EN %
                    C("21").Total = C("21").Cap1 * mT.SueldoDiario * (CDbl(mT.f_pvaca) / 100)
                ElseIf C("21").Cap2 <> 0.0 Then
                    C("21").Total = C("21").Cap2
                ElseIf C("21").Cap3 <> 0.0 Then
                    C("21").Total = (C("20").Total + C("20A").Total) * (C("21").Cap3 / 100)
                Else
                    C("21").Total = 0.0
                End If
            Else
                ' When not captured, the premium is f_pvaca percent of the "20" and "20A" totals,
                ' and Cap1 records their combined day counts. Example: 3000 + 263.01 at 25% gives
                ' about 815.75.
                C("21").Total = (C("20").Total + C("20A").Total) * (CDbl(mT.f_pvaca) / 100)
                C("21").Cap1 = C("20").Cap1 + C("20A").Cap1
            End If
            ' With an annual collection, the exemption is what remains of the yearly ceiling after
            ' the "EX21" accumulated so far. The first period of the year gets the full ceiling.
            If Not mA Is Nothing Then
                mConcepto = mA("EX21")
                If mP.IsAnioInicio Then
                    EX21 = ExentoUMA
                Else
                    ' When the ceiling and the accumulated amount print the same text, the
                    ' remainder is taken as exactly zero rather than a small subtraction result.
                    If ExentoUMA.ToString = mConcepto.AcumuladoAnual.ToString Then
                        EX21 = 0.0
                    Else
                        EX21 = ExentoUMA - mConcepto.AcumuladoAnual
                    End If
                End If
                ' A remainder below zero is clamped to 0. Example: ceiling 1500 with 1000
                ' accumulated leaves 500, so a premium of 815.75 splits into 500 exempt and 315.75
                ' taxed.
                If EX21 < 0 Then EX21 = 0.0
                If EX21 > C("21").Total Then
                    C("EX21").Total = C("21").Total
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    If EX21 > 0.0 Then
                        C("EX21").Total = EX21
                        C("21").Exento = EX21
                        C("21").Gravado = C("21").Total - C("21").Exento
                    Else
                        C("EX21").Total = 0.0
                        C("21").Exento = 0.0
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, only this period's premium is compared with the
                ' ceiling, with no yearly carry-over.
                If ExentoUMA > C("21").Total And C("21").Total > 0.0 Then
                    C("EX21").Total = C("21").Total

                    C("PGR1").Total += (C("21").Total - ExentoUMA)
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = ExentoUMA
                    C("21").Exento = ExentoUMA
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If
            End If
            ' Whatever branch ran, the exempt amount of "EX21" is added to the period's total
            ' exemption "EXEN".
            C("EXEN").Total += C("EX21").Total
        Catch EX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & EX.Message)
        End Try
    End Function

    'PRIMA VACACIONAL ANIVERSARIO
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim VacCam As Integer = 0
            Dim VacCam2 As Integer = 0
            Dim ANIVERSARIO As Double = 0.0
            Dim EX21 As Double
            Dim ExentoUMA As Double
            Dim DiasPrima As Integer
            Dim FechaPagoVac As Date
            Dim FechaPagoPVA As String
            Dim mConcepto As CLS_CONCEPTO
            Dim rows() As System.Data.DataRow
            Dim FechaIPrima As Date
            Dim FechaFPrima As Date
            Dim AplicaPrima As Boolean = False
            ' Company "003" with category "S" is handed to the proportional rule. The method then
            ' exits, so "EXEN" is updated only once, by that rule.
            If mT.ClaveCompania.Trim = "003" And mT.CategoriaFactor = "S" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, C, mA)
                Exit Function
            End If
            ExentoUMA = CDbl(IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
            'CALCULO DE LA FECHA DE PAGO DE PRIMA VACACIONAL
            FechaPagoVac = CDate(IIf(mT.FechaIngreso = #12:00:00 AM#, mT.FechaAlta, mT.FechaIngreso))
            ' A February 29 anniversary moves to February 28 when the period's year is not a leap
            ' year, so the date string built next stays parseable.
            If mP.IsBisiesto = False And FechaPagoVac.Day.ToString = "29" And FechaPagoVac.Month.ToString = "2" Then
                FechaPagoVac = FechaPagoVac.AddDays(-1)
            End If
            ' The anniversary in the current exercise is built as day/month/year text, in the same
            ' day-first order used by the other date strings in this method.
            FechaPagoPVA = FechaPagoVac.Day.ToString & "/" & FechaPagoVac.Month.ToString & "/" & mP.Ejercicio.ToString.Trim
            ' With frequency "PA", the window is the period itself and the premium always applies.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaIPrima = mP.FechaInicial
                FechaFPrima = mP.FechaFinal
                AplicaPrima = True
            End If
            ' With "IM" or "FM", the window is the whole accumulation month. The premium applies
            ' only in its first period ("IM") or its last period ("FM"). Any other frequency
            ' leaves AplicaPrima False, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaIPrima = CDate("1/" & mP.MesAcumula & "/" & mP.Ejercicio)
                FechaFPrima = CDate(mP.Dias_Mes & "/" & mP.MesAcumula & "/" & mP.Ejercicio)
                If mP.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then AplicaPrima = True
                If mP.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then AplicaPrima = True
            End If

            VacCam = mT.f_vaca
            VacCam2 = mT.f_pvaca
            ' The premium is paid only when the start date is before the window and this
            ' exercise's anniversary falls inside the window. Example: a start on day 10 of month
            ' 3 of an earlier year, with a period covering days 1–15 of month 3, qualifies.
            If AplicaPrima And FechaPagoVac < FechaIPrima And FechaIPrima <= CDate(FechaPagoPVA) And FechaFPrima >= CDate(FechaPagoPVA) Then
                ANIVERSARIO = DateDiff(DateInterval.Day, FechaPagoVac, mP.FechaInicial.AddMonths(-2)) / 365
                ANIVERSARIO = CDbl(Decimal.Truncate(CDec(ANIVERSARIO)))
                ANIVERSARIO = ANIVERSARIO + 1

                ' The premium is the worker's f_vaca days times the daily wage times f_pvaca
                ' percent. Example: 12 days, wage 500 and 25% give 1500.
                C("21").Total = (VacCam * mT.SueldoDiario * (CDbl(VacCam2) / 100)) 'prima sobre el sueldo diario
                C("21").Cap1 = CDbl(VacCam) 'numero de vacaciones
                If mT.ClaveCompania.Trim = "009" Then
                    ' For company "009", the yearly premium is turned into a daily amount, and
                    ' Total is that amount times DiasPrima.
                    C("21").Cap3 = C("21").Total / 365
                    DiasPrima = CInt(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaPagoVac.Day.ToString & "/" & FechaPagoVac.Month.ToString & "/" & Date.Now.Year)) And mP.FechaFinal >= CDate(FechaPagoVac.Day.ToString & "/" & FechaPagoVac.Month.ToString & "/" & Date.Now.Year))
                    C("21").Total = C("21").Cap3 * DiasPrima
                End If
                ' The annual-exemption logic matches the proportional rule, except that both
                ' values are trimmed before the text comparison.
                If Not mA Is Nothing Then 'CALCULO Y ACUMULAR EL EXENTO DE LA PRIMA VACACIONAL
                    mConcepto = mA("EX21")
                    If mP.IsAnioInicio Then
                        EX21 = ExentoUMA
                    Else
                        If ExentoUMA.ToString.Trim = mConcepto.AcumuladoAnual.ToString.Trim Then
                            EX21 = 0.0
                        Else
                            EX21 = ExentoUMA - mConcepto.AcumuladoAnual
                        End If
                    End If
                    If EX21 < 0.0 Then EX21 = 0.0
                    If EX21 > C("21").Total Then
                        C("EX21").Total = C("21").Total 'acumula el total del exento
                        C("21").Exento = C("21").Total ' exento del periodo
                        C("21").Gravado = C("21").Total - C("21").Exento
                    ElseIf EX21 > 0.0 Then
                        C("EX21").Total = EX21
                        C("21").Exento = EX21
                        C("21").Gravado = C("21").Total - C("21").Exento
                    ElseIf EX21 = 0.0 Then
                        C("EX21").Total = 0.0
                        C("21").Exento = 0.0
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                Else ' NO EXISTE NOMINAL ANUAL
                    If ExentoUMA > C("21").Total And C("21").Total > 0.0 Then
                        C("EX21").Total = ExentoUMA 'acumula el total del exento
                        C("PGR1").Total += (C("21").Total - ExentoUMA)
                        C("21").Exento = ExentoUMA ' exento del periodo
                        C("21").Gravado = C("21").Total - C("21").Exento
                    Else
                        C("EX21").Total = C("21").Total
                        C("21").Exento = C("21").Total
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                End If
            End If
            ' "EXEN" receives "EX21".Total even when the premium did not apply in this period, so
            ' it gets whatever value "EX21" already holds.
            C("EXEN").Total += C("EX21").Total

        Catch EX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & EX.Message)
        End Try
    End Function

    'PRIMA VACACIONAL CAPTURADA
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim EX21 As Double
            Dim mConcepto As CLS_CONCEPTO
            Dim ExentoUMA As Double =
                      CDbl(IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            ' In the captured path, Cap1 is a day count priced with f_pvaca, which is stored into
            ' Cap2 first; otherwise Cap3 is the amount. When not captured, Total keeps its prior
            ' value, and only the exemption split is computed.
            If C("21").Capturado Then 'Capturada

                If C("21").Cap1 <> 0.0 Then 'Prima Vacacional CAPTURADA EN %
                    C("21").Cap2 = mT.f_pvaca
                    C("21").Total = C("21").Cap1 * mT.SueldoDiario * (C("21").Cap2 / 100)  'prima sobre el sueldo diario

                Else
                    C("21").Total = C("21").Cap3 'prima como entero
                End If
            End If
            If Not mA Is Nothing Then 'CALCULO Y ACUMULAR EL EXENTO DE LA PRIMA VACACIONAL
                mConcepto = mA("EX21")
                If mP.IsAnioInicio Then
                    EX21 = ExentoUMA
                Else
                    ' Unlike the other variants, there is no text-equality shortcut here; the
                    ' plain difference is used and clamped at zero on the next line.
                    EX21 = ExentoUMA - mConcepto.AcumuladoAnual
                End If
                If EX21 < 0.0 Then EX21 = 0.0
                If EX21 > C("21").Total Then
                    C("EX21").Total = C("21").Total 'acumula el total del exento
                    C("21").Exento = C("21").Total 'exento del periodo
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    If EX21 > 0.0 Then
                        C("EX21").Total = EX21
                        C("21").Exento = EX21 'exento del periodo
                        C("21").Gravado = C("21").Total - C("21").Exento
                    Else
                        C("EX21").Total = 0.0
                        C("21").Exento = 0.0
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                End If
            Else ' NO EXISTE NOMINAL ANUAL
                If ExentoUMA > C("21").Total And C("21").Total > 0.0 Then
                    C("EX21").Total = C("21").Total
                    C("PGR1").Total += (C("21").Total - ExentoUMA)
                    C("21").Exento = C("21").Total ' exento del periodo
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = ExentoUMA
                    C("21").Exento = ExentoUMA ' exento del periodo
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If
            End If
            C("EXEN").Total += C("EX21").Total

        Catch EX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & EX.Message)
        End Try
    End Function

    '21A  PARTE DE LAS VACACIONES QUE SE ENTREGA EN EL MES CUMPLIDO EL EJERCICIO ANTERIOR
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured Cap1 is the amount. When not captured, Total keeps its prior value but is
            ' still added to "PGR1" and treated as fully taxable.
            If C("21A").Capturado Then 'CAPTURADA
                C("21A").Total = C("21A").Cap1
            End If
            C("PGR1").Total += C("21A").Total
            C("21A").Exento = 0.0
            C("21A").Gravado = C("21A").Total - C("21A").Exento

        Catch EX As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & EX.Message)
        End Try
    End Function

    '22 PREMIO X PRDUCTIVIDAD
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The first non-zero of Cap1, Cap2 and Cap3 becomes Total, whatever the Capturado flag
            ' says. When all three are zero, the prior Total is kept.
            If C("22").Cap1 <> 0.0 Then
                C("22").Total = C("22").Cap1
            ElseIf C("22").Cap2 <> 0.0 Then
                C("22").Total = C("22").Cap2
            ElseIf C("22").Cap3 <> 0.0 Then
                C("22").Total = C("22").Cap3
            End If
            C("PGR1").Total += C("22").Total
            C("22").Exento = 0.0
            C("22").Gravado = C("22").Total - C("22").Exento

        Catch EX As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & EX.Message)
        End Try
    End Function

    'GRATIFICACION POR 10 DE MAYO
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 sets the amount; in every case the Total is added to "PGR1" and
            ' fully taxed.
            If C("23").Capturado Then 'CAPTURADA
                C("23").Total = C("23").Cap1
            End If
            C("PGR1").Total += C("23").Total
            C("23").Exento = 0.0
            C("23").Gravado = C("23").Total - C("23").Exento

        Catch EX As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & EX.Message)
        End Try
    End Function

    '24 DESCUENTO DIAS PAGO EXCESO
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If C("24").Capturado Then 'CAPTURADA
                ' The captured amount is negated so it acts as a deduction. Example: Cap1 200
                ' gives Total −200 and Gravado −200. Unlike its neighbours, this concept is not
                ' added to "PGR1".
                C("24").Total = C("24").Cap1 * (-1)
            End If
            C("24").Exento = 0.0
            C("24").Gravado = C("24").Total - C("24").Exento

        Catch EX As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & EX.Message)
        End Try
    End Function

    'CONCEPTO 25 INCENTIVO DE VACACIONES
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same rule as the productivity premium: the first non-zero capture field wins, and
            ' otherwise the prior Total stays.
            If C("25").Cap1 <> 0.0 Then
                C("25").Total = C("25").Cap1
            ElseIf C("25").Cap2 <> 0.0 Then
                C("25").Total = C("25").Cap2
            ElseIf C("25").Cap3 <> 0.0 Then
                C("25").Total = C("25").Cap3
            End If
            C("PGR1").Total += C("25").Total
            C("25").Exento = 0.0
            C("25").Gravado = C("25").Total - C("25").Exento

        Catch EX As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & EX.Message)
        End Try
    End Function

    'CONCEPTO 27 AYUDA PARA RENTA
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim Dias_Aplicar As Double
            ' d_Mes is the day count of the month in which the period starts; it is used as the
            ' divisor for the general case.
            Dim d_Mes As Integer = DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            ' Payable days are the DVIG, DVAC, SEPD and DPEND days minus the DIASF, DIASP and
            ' DIASS days, so absences reduce the amount.
            Dias_Aplicar = C("DVIG").Total + C("DVAC").Total + C("SEPD").Total + C("DPEND").Total
            Dias_Aplicar -= C("DIASF").Total + C("DIASP").Total + C("DIASS").Total
            ' The captured Cap1 is a monthly amount turned into a daily rate. The divisor is 30
            ' for company "008", 15 for factor category "C", and otherwise the days of the
            ' starting month. Example: Cap1 3000, 15 days and a 31-day month give about 1451.61.
            If C("27").Capturado Then 'CAPTURADA
                If mT.ClaveCompania.Trim = "008" Then
                    C("27").Total = C("27").Cap1 / 30 * Dias_Aplicar
                Else
                    If mT.CategoriaFactor.Trim = "C" Then
                        C("27").Total = C("27").Cap1 / 15 * Dias_Aplicar
                    Else
                        C("27").Total = C("27").Cap1 / d_Mes * Dias_Aplicar
                    End If
                End If
            End If
            ' When not captured, the prior Total is kept and still added to "PGR1" as fully
            ' taxable.
            C("PGR1").Total += C("27").Total
            C("27").Exento = 0.0
            C("27").Gravado = C("27").Total - C("27").Exento


        Catch EX As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & EX.Message)
        End Try
    End Function

End Class
