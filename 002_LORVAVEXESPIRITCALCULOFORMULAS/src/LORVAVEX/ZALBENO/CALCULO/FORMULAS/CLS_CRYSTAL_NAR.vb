' Computes payroll concepts: vacation premium (21) with its exempt part (EX21), and a set of
' mostly captured perceptions (21A to 29). Every routine reads and writes Total, Exento, Gravado
' and the Cap fields of entries in the shared concept collection, looked up by code. Taxable
' amounts are added into the PGR1 total and exempt premium amounts into the EXEN total.
' p_21_PRIMA_VACACIONAL_ picks one of three premium variants from gPARAMS02.TipoPrimaVacacional,
' and the proportional variant needs concepts 20 and 20A already computed. Errors are caught per
' routine and shown in a MessageBox, and nothing is returned to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_FUNCIONES
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_NAR : Implements I_FORMULARIO
#Region "Funciones Crystal para la Nómina Estándar"

        ''' <summary>
        ''' Entry point for concept 21. A captured premium is priced here and capped at fifteen
        ''' times GetSalarioMinimo_. Otherwise it delegates to the variant chosen by
        ''' gPARAMS02.TipoPrimaVacacional ("P", "A" or "C"); any other value leaves concept 21
        ''' untouched. The captured path does not add to PGR1 or EXEN.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim PR As CLS_PERIODO = mPERIODO
                Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' Exemption ceiling for this path. For example, if GetSalarioMinimo_ returns 200,
                ' SMV is 3000.
                Dim SMV As Double = GetSalarioMinimo_(TJ, PR) * 15

                ' Capture precedence: Cap1 is read as days and wins over Cap2, which is a fixed
                ' amount. With neither set, the premium is zero.
                If CT.Item("21").Capturado Then
                    If CT.Item("21").Cap1 <> 0 Then
                        ' Days times daily wage times premium percent. Example: 6 × 500 × (25 /
                        ' 100) = 750.
                        CT.Item("21").Total = CT.Item("21").Cap1 * TJ.SueldoDiario * (TJ.f_pvaca / 100)
                    ElseIf CT.Item("21").Cap2 <> 0 Then
                        CT.Item("21").Total = CT.Item("21").Cap2
                    Else
                        CT.Item("21").Total = 0
                    End If

                    ' A zero total skips the split, so EX21, Exento and Gravado keep whatever they
                    ' held before.
                    If CT.Item("21").Total <> 0 Then
                        ' A total below the ceiling is fully exempt. Otherwise the exempt part is
                        ' SMV and the excess becomes Gravado. Example: total 750 against SMV 3000
                        ' gives 750 exempt and 0 taxable.
                        If SMV > CT.Item("21").Total Then
                            CT.Item("EX21").Total = CT.Item("21").Total
                            CT.Item("21").Exento = CT.Item("21").Total
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        Else
                            CT.Item("EX21").Total = SMV
                            CT.Item("21").Exento = SMV
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        End If
                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TJ, PR, CT, CA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TJ, PR, CT, CA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TJ, PR, CT, CA)
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Proportional premium. It prices concept 21 from captures or from the vacation pay in 20
        ''' and 20A. It then splits the premium against the exemption still left for the year, using
        ''' the annual EX21 accumulation when an annual collection is given. It finally adds EX21
        ''' into EXEN.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim K As Integer
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim PR As CLS_PERIODO = mPERIODO
                Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' Fifteen times GetSalarioMinimo_, used as the yearly exemption ceiling below.
                Dim VSMR As Double = GetSalarioMinimo_(TJ, PR) * 15

                If CT.Item("21").Capturado Then
                    If CT.Item("21").Cap1 <> 0 Then
                        'El Monto de la Prima Vacacional se obtiene multiplicando el (Total de Días de Vacaciones Pendientes X el Sueldo Diario Quincenal) X PRIMA VACACIONAL
                        CT.Item("21").Total = CT.Item("21").Cap1 * TJ.SueldoDiario * (TJ.f_pvaca / 100)
                    ElseIf CT.Item("21").Cap2 <> 0 Then
                        ' Cap2 is taken as a ready amount and Cap3 as a percent of the vacation
                        ' pay in 20 plus 20A. Example: 20 + 20A = 4000 and Cap3 = 25 gives 1000.
                        CT.Item("21").Total = CT.Item("21").Cap2
                    ElseIf CT.Item("21").Cap3 <> 0 Then
                        CT.Item("21").Total = (CT.Item("20").Total + CT.Item("20A").Total) * (CT.Item("21").Cap3 / 100)
                    Else
                        CT.Item("21").Total = 0
                    End If
                Else
                    ' Uncaptured path: the premium is the worker's f_pvaca percent of concepts 20
                    ' and 20A, so those must be computed first. Cap1 is rewritten with their
                    ' combined day counts so the days show on concept 21.
                    CT.Item("21").Total = (CT.Item("20").Total + CT.Item("20A").Total) * (TJ.f_pvaca / 100)
                    CT.Item("21").Cap1 = (CT.Item("20").Cap1 + CT.Item("20A").Cap1)
                End If

                ' With annual data, the ceiling is reduced by the EX21 already exempted this year.
                ' Without it, the full ceiling applies to this period alone.
                If Not CA Is Nothing Then
                    Dim CTEX21 As CLS_CONCEPTO = CA.Item("EX21")
                    Dim ACUMG As Double
                    If PR.IsAnioInicio Then
                        ' At the start of the year nothing has been accumulated yet, so the whole
                        ' ceiling is available.
                        ACUMG = VSMR
                    Else
                        ' Equality is tested on the text forms of the two doubles. Matching text
                        ' means the ceiling is used up and the remainder is 0.
                        If VSMR.ToString = CTEX21.AcumuladoAnual.ToString Then
                            ACUMG = 0
                        Else
                            ' Example: ceiling 3000 with 2500 already exempted leaves 500
                            ' available.
                            ACUMG = VSMR - CTEX21.AcumuladoAnual
                        End If
                    End If

                    ' Prior exemptions above the ceiling would give a negative remainder, so it is
                    ' floored at 0.
                    If ACUMG < 0 Then
                        ACUMG = 0
                    End If

                    ' Remainder greater than the premium: the whole premium is exempt and PGR1 is
                    ' not touched.
                    If ACUMG > CT.Item("21").Total Then
                        CT.Item("EX21").Total = CT.Item("21").Total
                        CT.Item("21").Exento = CT.Item("21").Total
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    ElseIf ACUMG > 0 Then
                        ' Partial remainder: e.g. remainder 500 on a premium of 750 gives EX21
                        ' 500, Gravado 250, and PGR1 increased by 250.
                        CT.Item("EX21").Total = ACUMG
                        CT.Item("PGR1").Total += (CT.Item("21").Total - ACUMG)
                        CT.Item("21").Exento = ACUMG
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    Else
                        ' No exemption left: EX21 and Exento get 0.01 while Gravado carries the
                        ' full premium. Nothing is added to PGR1 on this path.
                        CT.Item("EX21").Total = 0.01
                        CT.Item("21").Exento = 0.01
                        CT.Item("21").Gravado = CT.Item("21").Total
                    End If
                Else
                    ' Without annual data, a non-negative premium under the ceiling is fully
                    ' exempt. A larger or negative one gets exactly VSMR exempt, and no excess is
                    ' added to PGR1.
                    If VSMR > CT.Item("21").Total And CT.Item("21").Total >= 0 Then
                        CT.Item("EX21").Total = CT.Item("21").Total
                        CT.Item("21").Exento = CT.Item("21").Total
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    Else
                        CT.Item("EX21").Total = VSMR
                        CT.Item("21").Exento = VSMR
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    End If
                End If
                ' Runs on every path, so EXEN grows by whatever EX21 holds after the split.
                CT.Item("EXEN").Total += CT.Item("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Anniversary premium. It pays the worker's full vacation days × daily wage × premium
        ''' percent, but only in the period window that holds the hiring anniversary in the fiscal
        ''' year. The exempt split follows the same remaining-ceiling scheme as the proportional
        ''' variant.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim FECCON As String, FECP As Date, FECHOY As Date
            Dim INT As Double, ACUMG As Double, DITR As Integer = 0
            Dim DIASPVaC As Integer = 0, XS As Boolean = False
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim PR As CLS_PERIODO = mPERIODO
                Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' Company "003" workers with CategoriaFactor "S" are routed to the proportional
                ' calculation and leave immediately. They never reach the EXEN addition at the end
                ' of this routine, which the proportional routine does itself.
                If TJ.ClaveCompania.Trim = "003" And TJ.CategoriaFactor = "S" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TJ, PR, CT, CA)
                    Exit Function
                End If

                Dim VSMR As Double = GetSalarioMinimo_(TJ, PR) * 15
                ' FechaIngreso is used when set, and FechaAlta otherwise.
                Dim FEING As Date = IIf(TJ.FechaIngreso = Nothing, CDate(TJ.FechaAlta), CDate(TJ.FechaIngreso))
                ' A 29 February hiring date becomes 28 February when the period's year is not a
                ' leap year, so the anniversary string below can still be parsed.
                If PR.IsBisiesto = False And FEING.Day.ToString = "29" And FEING.Month.ToString = "2" Then
                    FEING = FEING.AddDays(-1)
                End If
                ' The anniversary in the current fiscal year is built as day/month/year text.
                ' CDate later parses it with the current culture, so day-first date settings are
                ' assumed.
                FECCON = FEING.Day.ToString & "/" & FEING.Month.ToString & "/" & PR.Ejercicio.ToString.Trim
                ' "PA" tests the pay period's own dates and is always eligible. "IM" and "FM" test
                ' the whole accumulation month but are eligible only in its first or last period.
                ' Any other value leaves XS False, so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FECP = PR.FechaInicial
                    FECHOY = PR.FechaFinal
                    XS = True
                ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FECP = CDate("1/" & CStr(PR.MesAcumula) & "/" & CStr(PR.Ejercicio))
                    ' Builds the last day of the accumulation month from Dias_Mes, e.g.
                    ' "31/3/2024".
                    FECHOY = CDate(CStr(PR.Dias_Mes) & "/" & CStr(PR.MesAcumula) & "/" & CStr(PR.Ejercicio))
                    If PR.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        XS = True
                    End If
                    If PR.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        XS = True
                    End If
                End If
                ' Full vacation entitlement in days and premium percent come from the worker
                ' record, not from captures.
                DITR = TJ.f_vaca 'Dias que le corresponden al trabajador
                DIASPVaC = TJ.f_pvaca
                ' The worker must be hired before the window opens, and the anniversary must fall
                ' between FECP and FECHOY inclusive. Example: hired 15/3/2018, PA period
                ' 1/3–15/3/2024, anniversary 15/3/2024 is inside the window.
                If XS = True And FEING < FECP And FECP <= CDate(FECCON) And FECHOY >= CDate(FECCON) Then
                    ' Counts whole years from hiring to two months before the period start, then
                    ' adds one. For example, 2190 days gives 6 and then 7.
                    INT = DateDiff(DateInterval.Day, FEING, PR.FechaInicial.AddMonths(-2)) / 365
                    INT = Decimal.Truncate(CDec(INT))
                    INT = INT + 1
                    CT.Item("21").Total = DITR * TJ.SueldoDiario * (DIASPVaC / 100) 'Dias x Sueldo diario * (Prima Vacacional / 100)
                    CT.Item("21").Cap1 = DITR
                    If Not CA Is Nothing Then
                        Dim CTEX21 As CLS_CONCEPTO = CA.Item("EX21")
                        If PR.IsAnioInicio Then
                            ACUMG = VSMR
                        Else
                            ' Same text-based equality as in the proportional routine, with
                            ' surrounding spaces trimmed before comparing.
                            If VSMR.ToString.Trim = CTEX21.AcumuladoAnual.ToString.Trim Then
                                ACUMG = 0
                            Else
                                ACUMG = VSMR - CTEX21.AcumuladoAnual
                            End If
                        End If
                        If ACUMG < 0 Then
                            ACUMG = 0
                        End If

                        If ACUMG > CT.Item("21").Total Then
                            CT.Item("EX21").Total = CT.Item("21").Total
                            CT.Item("21").Exento = CT.Item("21").Total
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        ElseIf ACUMG > 0 Then
                            CT.Item("EX21").Total = ACUMG
                            CT.Item("21").Exento = ACUMG
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        ElseIf ACUMG = 0 Then
                            ' With no exemption left, 0.01 is exempt and Gravado is the premium
                            ' minus 0.01.
                            CT.Item("EX21").Total = 0.01
                            CT.Item("21").Exento = 0.01
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        End If

                    Else
                        ' Without annual data, any excess over VSMR is added to PGR1 on this path.
                        ' Example: premium 3500 against 3000 adds 500.
                        If VSMR > CT.Item("21").Total And CT.Item("21").Total >= 0 Then
                            CT.Item("EX21").Total = CT.Item("21").Total
                            CT.Item("21").Exento = CT.Item("21").Total
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        Else
                            CT.Item("EX21").Total = VSMR
                            CT.Item("PGR1").Total += (CT.Item("21").Total - VSMR)
                            CT.Item("21").Exento = VSMR
                            CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the anniversary test fails, adding whatever EX21 already held.
                CT.Item("EXEN").Total += CT.Item("EX21").Total
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Premium taken from captures. Cap1 gives days priced at the worker's premium percent,
        ''' otherwise Cap3 is a fixed amount. An uncaptured concept keeps its existing Total. The
        ''' result is then split against the remaining yearly ceiling.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim PR As CLS_PERIODO = mPERIODO
                Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim SMV As Double = GetSalarioMinimo_(TJ, PR) * 15

                If CT.Item("21").Capturado Then
                    If CT.Item("21").Cap1 <> 0 Then
                        ' Cap2 is overwritten with the worker's f_pvaca, so any captured Cap2 is
                        ' discarded before pricing.
                        CT.Item("21").Cap2 = TJ.f_pvaca
                        CT.Item("21").Total = CT.Item("21").Cap1 * TJ.SueldoDiario * (CT.Item("21").Cap2 / 100)
                    Else
                        CT.Item("21").Total = CT.Item("21").Cap3
                    End If
                End If
                If Not CA Is Nothing Then
                    Dim CTEX21 As CLS_CONCEPTO = CA.Item("EX21")
                    Dim ACUMG As Double
                    If PR.IsAnioInicio Then
                        ACUMG = SMV
                    Else
                        ' Unlike the other variants, the remainder is a plain subtraction with no
                        ' text comparison.
                        ACUMG = SMV - CTEX21.AcumuladoAnual
                    End If

                    If ACUMG < 0 Then
                        ACUMG = 0
                    End If


                    ' Only two outcomes exist. With a remainder of 0, EX21 is 0 and the whole
                    ' premium goes to PGR1. Example: remainder 500 on 750 gives 250 to PGR1.
                    If ACUMG > CT.Item("21").Total Then
                        CT.Item("EX21").Total = CT.Item("21").Total
                        CT.Item("21").Exento = CT.Item("21").Total
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    Else
                        CT.Item("EX21").Total = ACUMG
                        CT.Item("PGR1").Total += (CT.Item("21").Total - ACUMG)
                        CT.Item("21").Exento = ACUMG
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    End If
                Else
                    ' Without annual data the ceiling caps the exempt part, but the excess is not
                    ' added to PGR1.
                    If SMV > CT.Item("21").Total And CT.Item("21").Total >= 0 Then
                        CT.Item("EX21").Total = CT.Item("21").Total
                        CT.Item("21").Exento = CT.Item("21").Total
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    Else
                        CT.Item("EX21").Total = SMV
                        CT.Item("21").Exento = SMV
                        CT.Item("21").Gravado = CT.Item("21").Total - CT.Item("21").Exento
                    End If
                End If
                CT.Item("EXEN").Total += CT.Item("EX21").Total


            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Previous-year premium: a captured Cap1 becomes the total. Without capture the existing
        ''' Total is kept. Either way the amount is fully taxable and added to PGR1.
        ''' </summary>
        Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CT.Item("21A").Capturado Then
                    CT.Item("21A").Total = CT.Item("21A").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("21A").Total
                CT.Item("21A").Exento = 0
                CT.Item("21A").Gravado = CT.Item("21A").Total - CT.Item("21A").Exento

            Catch ex As Exception
                MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Productivity prize: the first non-zero of Cap1, Cap2, Cap3 becomes the total, with no
        ''' Capturado check. If all three are zero, the prior Total stays and is still added to
        ''' PGR1.
        ''' </summary>
        Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CT.Item("22").Cap1 <> 0 Then
                    CT.Item("22").Total = CT.Item("22").Cap1
                ElseIf CT.Item("22").Cap2 <> 0 Then
                    CT.Item("22").Total = CT.Item("22").Cap2
                ElseIf CT.Item("22").Cap3 <> 0 Then
                    CT.Item("22").Total = CT.Item("22").Cap3
                End If
                CT.Item("PGR1").Total += CT.Item("22").Total
                CT.Item("22").Exento = 0
                CT.Item("22").Gravado = CT.Item("22").Total - CT.Item("22").Exento

            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured gratification. The Total is not reset, so an uncaptured entry adds its existing
        ''' value to PGR1.
        ''' </summary>
        Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CT.Item("23").Capturado Then
                    CT.Item("23").Total = CT.Item("23").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("23").Total
                CT.Item("23").Exento = 0
                CT.Item("23").Gravado = CT.Item("23").Total - CT.Item("23").Exento

            Catch ex As Exception
                MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Overpayment discount is stored as the negated Cap1. It is marked taxable but not added
        ''' to PGR1.
        ''' </summary>
        Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CT.Item("24").Capturado Then
                    CT.Item("24").Total = CT.Item("24").Cap1 * -1
                End If
                CT.Item("24").Exento = 0
                CT.Item("24").Gravado = CT.Item("24").Total - CT.Item("24").Exento

            Catch ex As Exception
                MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same first-non-zero capture rule as concept 22, and the result is fully taxable.
        ''' </summary>
        Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CT.Item("25").Cap1 <> 0 Then
                    CT.Item("25").Total = CT.Item("25").Cap1
                ElseIf CT.Item("25").Cap2 <> 0 Then
                    CT.Item("25").Total = CT.Item("25").Cap2
                ElseIf CT.Item("25").Cap3 <> 0 Then
                    CT.Item("25").Total = CT.Item("25").Cap3
                End If

                CT.Item("PGR1").Total += CT.Item("25").Total
                CT.Item("25").Exento = 0
                CT.Item("25").Gravado = CT.Item("25").Total - CT.Item("25").Exento

            Catch ex As Exception
                MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Rent aid prorates a captured monthly Cap1 by days worked in the period.
        ''' </summary>
        Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PR As CLS_PERIODO = mPERIODO
                Dim TJ As CLS_TRABAJADORc = mTRABAJADOR
                ' Calendar length of the month the period starts in, used as the default divisor.
                Dim DIASMES As Integer = DateTime.DaysInMonth(Year(PR.FechaInicial), Month(PR.FechaInicial))
                ' Days worked are the days from DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP and
                ' DIASS. Those concepts must already hold their totals.
                Dim DIASTRAB As Double = CT.Item("DVIG").Total + CT.Item("DVAC").Total + CT.Item("SEPD").Total + CT.Item("DPEND").Total
                DIASTRAB = DIASTRAB - (CT.Item("DIASF").Total + CT.Item("DIASP").Total + CT.Item("DIASS").Total)

                If CT.Item("27").Capturado Then
                    ' Divisor choice: 30 for company "008", 15 for CategoriaFactor "C", otherwise
                    ' the real month length. Example: Cap1 3000, 31-day month, 15 days worked
                    ' gives about 1451.61.
                    If TJ.ClaveCompania.Trim = "008" Then
                        CT.Item("27").Total = (CT.Item("27").Cap1 / 30) * DIASTRAB
                    ElseIf TJ.CategoriaFactor.Trim = "C" Then
                        CT.Item("27").Total = (CT.Item("27").Cap1 / 15) * DIASTRAB
                    Else
                        CT.Item("27").Total = (CT.Item("27").Cap1 / DIASMES) * DIASTRAB
                    End If
                End If

                ' An uncaptured entry keeps its prior Total, which is still added here.
                CT.Item("PGR1").Total += CT.Item("27").Total
                CT.Item("27").Exento = 0
                CT.Item("27").Gravado = CT.Item("27").Total - CT.Item("27").Exento

            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured gasoline aid, taken as-is and fully taxable. It is not reset when uncaptured.
        ''' </summary>
        Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If CT.Item("27B").Capturado Then
                    CT.Item("27B").Total = CT.Item("27B").Cap1
                End If

                CT.Item("PGR1").Total += CT.Item("27B").Total
                CT.Item("27B").Exento = 0
                CT.Item("27B").Gravado = CT.Item("27B").Total - CT.Item("27B").Exento

            Catch ex As Exception
                MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Transport aid is reset to 0 first, so only a capture in this run produces an amount for
        ''' PGR1.
        ''' </summary>
        Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PR As CLS_PERIODO = mPERIODO
                CT.Item("27D").Total = 0
                If CT.Item("27D").Capturado Then
                    CT.Item("27D").Total = CT.Item("27D").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("27D").Total
                CT.Item("27D").Exento = 0
                CT.Item("27D").Gravado = CT.Item("27D").Total - CT.Item("27D").Exento

            Catch ex As Exception
                MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same reset-then-capture pattern as 27D: school supplies aid is fully taxable.
        ''' </summary>
        Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PR As CLS_PERIODO = mPERIODO
                CT.Item("27E").Total = 0
                If CT.Item("27E").Capturado Then
                    CT.Item("27E").Total = CT.Item("27E").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("27E").Total
                CT.Item("27E").Exento = 0
                CT.Item("27E").Gravado = CT.Item("27E").Total - CT.Item("27E").Exento

            Catch ex As Exception
                MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Bereavement aid is reset to 0, then set from Cap1 when captured and added in full to
        ''' PGR1.
        ''' </summary>
        Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PR As CLS_PERIODO = mPERIODO
                CT.Item("28").Total = 0
                If CT.Item("28").Capturado Then
                    CT.Item("28").Total = CT.Item("28").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("28").Total
                CT.Item("28").Exento = 0
                CT.Item("28").Gravado = CT.Item("28").Total - CT.Item("28").Exento

            Catch ex As Exception
                MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Bonus follows the same reset-then-capture pattern. It has no exempt part, so Gravado
        ''' equals Total.
        ''' </summary>
        Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PR As CLS_PERIODO = mPERIODO
                CT.Item("29").Total = 0
                If CT.Item("29").Capturado Then
                    CT.Item("29").Total = CT.Item("29").Cap1
                End If
                CT.Item("PGR1").Total += CT.Item("29").Total
                CT.Item("29").Exento = 0
                CT.Item("29").Gravado = CT.Item("29").Total - CT.Item("29").Exento

            Catch ex As Exception
                MessageBox.Show("p_29_BONO_ : " & ex.Message)
            End Try
        End Function

#End Region

    End Class

End Namespace
