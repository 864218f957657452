' Computes the vacation premium (concept "21") and a set of other payroll perceptions for one
' worker and one period, writing every result into the shared concept collection passed in by the
' caller. The routines are Functions with no declared return type, so their only effect is what
' they change on CONCEPTOS items. p_21_PRIMA_VACACIONAL_ chooses how concept "21" is calculated:
' it uses captured values directly, or it picks the proportional, anniversary or captured variant
' from the company key, the category factor and gPARAMS02.TipoPrimaVacacional. Those variants cap
' the exempt part at fifteen times GetSalarioMinimo_, less what EX21 has already accumulated this
' year, and then add EX21 into EXEN. Every other routine fills its own concept's Total, marks it
' fully taxable and adds it to PGR1. Some routines read totals of other concepts ("20", "20A",
' DVIG and similar), so those must already hold this period's values when these run.
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL
        Implements I_FORMULARIO


#Region "TRABAJADORES :: PERCEPCIONES"
        ' #######################################################################
        ' ###################### TRABAJADORES :: PERCEPCIONES ###################
        ' #######################################################################
        Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            '===========================================================================================================================
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' Exempt ceiling for the premium is the worker's minimum-wage value for the period
                ' times 15; for example, a value of 200 gives a ceiling of 3000.
                Dim ValorSMG_ANUAL As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15

                '----------------------------------------------------------------------------------------------------------------------------------------------------
                If CONCEPTOS("21").Capturado Then
                    ' Captured values are tried in order. Cap1 is treated as a day count priced at
                    ' the daily salary and the worker's premium percentage, so Cap1 6,
                    ' SueldoDiario 500 and f_pvaca 25 give 6 × 500 × 0.25 = 750. Otherwise Cap2 is
                    ' taken as a ready amount, and if both are zero the total is zero.
                    If CONCEPTOS("21").Cap1 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                    ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                    Else
                        CONCEPTOS("21").Total = 0
                    End If

                    ' A zero total skips the exempt/taxable split, so EX21, Exento and Gravado
                    ' keep whatever values they held before.
                    If CONCEPTOS("21").Total <> 0 Then
                        If ValorSMG_ANUAL > CONCEPTOS("21").Total Then
                            'Es IMSS
                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMG_ANUAL
                            CONCEPTOS("21").Exento = ValorSMG_ANUAL
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        Else
                            'Es IMSS
                            CONCEPTOS("EX21").Total = ValorSMG_ANUAL
                            ' Total at or above the ceiling: the exempt part is capped at the
                            ' ceiling and the rest is taxable. For example, ceiling 3000 and Total
                            ' 4000 give Exento 3000 and Gravado 1000.
                            CONCEPTOS("21").Exento = ValorSMG_ANUAL
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        End If

                        '--------------------------------------------------------------------------------
                    End If   '<- If CONCEPTOS("21").Total <> 0 Then

                    '==================================================================================================================================
                Else  '<- If CONCEPTOS("21").Capturado Then

                    ' Company "003" with category factor "C" goes to the anniversary routine. Any
                    ' other "003" category gets no computation here, so concept "21" is left as it
                    ' was.
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    End If

                    ' For all other companies the parameter picks the variant: "P" proportional,
                    ' "A" anniversary, "C" captured. Any other value leaves concept "21" untouched
                    ' for this period.
                    If TRABAJADOR.ClaveCompania.Trim <> "003" Then
                        If gPARAMS02.TipoPrimaVacacional = "P" Then 'ES PROPORCIONAL
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then 'ES ANIVERSARIO
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then 'ES CAPTURADA
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                        End If

                    End If


                End If   '<- If CONCEPTOS("21").Capturado Then

                '----------------------------------------------------------------------------------------------------------------------------
            Catch ex As Exception
                ' Any exception is shown and swallowed, so the caller continues with whatever
                ' values were written before the failure.
                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)

            Finally
            End Try
        End Function

        '##############################################################################################################################
        Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            '=================================================================================
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim ValorSMG_ANUAL As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15

                '----------------------------------------------------------------------------------------------------------------------------------------------------
                If CONCEPTOS("21").Capturado Then

                    ' Captured priority is Cap1 as days × daily salary × premium percentage, then
                    ' Cap2 as a fixed amount, then Cap3 as a percentage of the "20" plus "20A"
                    ' totals, otherwise zero. For example, 20 + 20A = 3000 with Cap3 25 gives 750.
                    If CONCEPTOS("21").Cap1 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)

                    ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap2

                    ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                        CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)

                    Else
                        CONCEPTOS("21").Total = 0

                    End If

                Else
                    ' Not captured: the premium is f_pvaca percent of the "20" plus "20A" totals,
                    ' so 3000 at 25 gives 750. Cap1 is overwritten with the combined Cap1 of those
                    ' two concepts.
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                    CONCEPTOS("21").Cap1 = CONCEPTOS("20").Cap1 + CONCEPTOS("20A").Cap1

                End If

                '------------------------------------------------------------------------------------------------------------------------------------------------------------------
                If Not CONCEPTOSANUALES Is Nothing Then
                    ' With annual concepts present, the available ceiling is the full ceiling
                    ' minus the exempt amount already accumulated in EX21 this year. In a period
                    ' flagged as the start of the year, the full ceiling is used. For example,
                    ' ceiling 3000 with 1200 accumulated leaves 1800. Whichever branch runs, EX21
                    ' is then added to the EXEN running total.
                    Dim CONCEPTO_EX21 As CLS_CONCEPTO = CONCEPTOSANUALES("EX21")

                    Dim ValorSMGDISP As Double
                    If PERIODO.IsAnioInicio Then
                        ValorSMGDISP = ValorSMG_ANUAL
                    Else
                        ValorSMGDISP = ValorSMG_ANUAL - CONCEPTO_EX21.AcumuladoAnual
                    End If
                    ' Clamping to zero means that once the year's exemption is used up, the whole
                    ' premium becomes taxable, with no negative exemption.
                    If ValorSMGDISP < 0 Then ValorSMGDISP = 0

                    ' A premium below the remaining ceiling is fully exempt and Gravado ends at
                    ' zero.
                    If ValorSMGDISP > CONCEPTOS("21").Total Then
                        'Es IMSS
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        'Es IMSS
                        CONCEPTOS("EX21").Total = ValorSMGDISP
                        ' Otherwise the exemption is limited to what remains, and the excess goes
                        ' both to PGR1 and to Gravado. For example, 1800 available and Total 2500
                        ' give Exento 1800, Gravado 700 and PGR1 +700.
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMGDISP
                        CONCEPTOS("21").Exento = ValorSMGDISP
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                    End If

                Else
                    ' Without annual concepts, nothing accumulated earlier is subtracted. The
                    ' first branch is taken only for a positive Total below the full ceiling.
                    If ValorSMG_ANUAL > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                        'Es IMSS
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMG_ANUAL
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        'Es IMSS
                        CONCEPTOS("EX21").Total = ValorSMG_ANUAL
                        CONCEPTOS("21").Exento = ValorSMG_ANUAL
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                End If

                '======================================================================
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)

            Finally
            End Try
        End Function


        '##############################################################################################################################
        Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            '-------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim ANIOS As Double
                Dim fecha_ini As Date
                Dim f_vaca As Integer = 0
                Dim f_pvaca As Integer = 0

                ' Company "003" with factor "S" is delegated wholesale to the proportional
                ' routine. Here the factor is compared without Trim, unlike the dispatcher, so
                ' trailing spaces send the worker down the anniversary path instead.
                If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                Else
                    '-------------------------------------------------------------------------------------------
                    Dim ValorSMG_ANUAL As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
                    ' The start date falls back to FechaAlta when FechaIngreso holds the default
                    ' Date value. IIf evaluates both arguments before choosing.
                    fecha_ini = IIf(TRABAJADOR.FechaIngreso = Nothing, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)
                    f_vaca = TRABAJADOR.f_vaca
                    f_pvaca = TRABAJADOR.f_pvaca

                    ' The premium is computed only in the period containing the worker's
                    ' anniversary. The period must start after the start date, and this year's
                    ' anniversary must fall between FechaInicial and FechaFinal. The anniversary
                    ' date is built as a day/month/year string and converted implicitly, so
                    ' culture date order matters, and a 29 February start date fails to convert in
                    ' a non-leap year and ends in the message box. The year comes from the system
                    ' clock, not from the period. Example: start 10/03, period 01/03 to 15/03 of
                    ' the current year, so the premium is computed. Outside that window nothing is
                    ' written to "21", but EX21's existing total is still added to EXEN.
                    If (fecha_ini < PERIODO.FechaInicial And PERIODO.FechaInicial <= (fecha_ini.Day.ToString & "/" & fecha_ini.Month.ToString & "/" & DateTime.Now.Year)) And _
               (PERIODO.FechaFinal >= (fecha_ini.Day.ToString & "/" & fecha_ini.Month.ToString & "/" & DateTime.Now.Year)) Then

                        ' Years of service are the days from the start date to two months before
                        ' the period start, divided by 365, truncated and plus one. For example,
                        ' 1900 days gives 5.2, then 5, then 6.
                        ANIOS = DateDiff(DateInterval.Day, fecha_ini, PERIODO.FechaInicial.AddMonths(-2)) / 365
                        ANIOS = Convert.ToDouble(Decimal.Truncate(ANIOS))
                        ANIOS = ANIOS + 1

                        ' Premium = f_vaca days × daily salary × f_pvaca percent; for example, 12
                        ' × 400 × 25% = 1200. Cap1 keeps the day count.
                        CONCEPTOS("21").Total = f_vaca * TRABAJADOR.SueldoDiario * (f_pvaca / 100)
                        CONCEPTOS("21").Cap1 = f_vaca

                        '----------------------------------------------------------------------------------
                        If TRABAJADOR.ClaveCompania.Trim = "009" Then
                            ' For company "009", Cap3 becomes the per-day share of the premium,
                            ' for example 1200 / 365 ≈ 3.29, and Total is then rebuilt as that
                            ' rate times AÑOS_LAB_PRIMERO.
                            CONCEPTOS("21").Cap3 = CONCEPTOS("21").Total / 365
                            Dim AÑOS_LAB_PRIMERO As Integer
                            AÑOS_LAB_PRIMERO = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_ini.Day.ToString & "/" & fecha_ini.Month.ToString & "/" & DateTime.Now.Year), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) And (PERIODO.FechaFinal >= (fecha_ini.Day.ToString & "/" & fecha_ini.Month.ToString & "/" & DateTime.Now.Year))

                            CONCEPTOS("21").Total = CONCEPTOS("21").Cap3 * AÑOS_LAB_PRIMERO

                        End If

                        '====================================================================================
                        If Not CONCEPTOSANUALES Is Nothing Then

                            ' Same remaining-ceiling rule as the proportional routine: the full
                            ' ceiling at the start of the year, otherwise the ceiling minus the
                            ' EX21 annual accumulation, never below zero.
                            Dim CONCEPTO_EX21 As CLS_CONCEPTO = CONCEPTOSANUALES("EX21")

                            Dim ValorSMGDISP As Double
                            If PERIODO.IsAnioInicio Then
                                ValorSMGDISP = ValorSMG_ANUAL
                            Else
                                ValorSMGDISP = ValorSMG_ANUAL - CONCEPTO_EX21.AcumuladoAnual
                            End If
                            If ValorSMGDISP < 0 Then ValorSMGDISP = 0

                            If ValorSMGDISP > CONCEPTOS("21").Total Then
                                'Es IMSS
                                CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                                CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                                CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                            Else
                                'Es IMSS
                                CONCEPTOS("EX21").Total = ValorSMGDISP
                                ' Excess over the remaining ceiling is added to PGR1 and becomes
                                ' the taxable part.
                                CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMGDISP
                                CONCEPTOS("21").Exento = ValorSMGDISP
                                CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                            End If

                        Else
                            If ValorSMG_ANUAL > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                                'Es IMSS
                                CONCEPTOS("EX21").Total = ValorSMG_ANUAL
                                CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMG_ANUAL
                                CONCEPTOS("21").Exento = ValorSMG_ANUAL
                                CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                            Else
                                'Es IMSS
                                CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                                ' In this branch the whole Total is marked exempt, so Gravado is
                                ' zero.
                                CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                                CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                            End If

                        End If

                    End If

                    '======================================================================
                    CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

                End If

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)

            Finally
            End Try
        End Function

        '##############################################################################################################################
        Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            '======================================================================================
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim ValorSMG_ANUAL As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15

                '----------------------------------------------------------------------------------------------------------------------------------------------------
                If CONCEPTOS("21").Capturado Or CONCEPTOS("21").Cap3 <> 0 Then
                    If CONCEPTOS("21").Cap1 <> 0 AndAlso CONCEPTOS("21").Cap2 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)
                        '-------------------------------------------------------------------------------
                    ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap3

                    End If

                End If  '<- If CONCEPTOS("21").Capturado Then

                '--------------------------------------------------------------------------------------------------------
                If Not CONCEPTOSANUALES Is Nothing Then

                    ' Remaining ceiling is computed as in the other variants, so a prior EX21
                    ' accumulation reduces what can still be exempt in this period.
                    Dim CONCEPTO_EX21 As CLS_CONCEPTO = CONCEPTOSANUALES("EX21")

                    Dim ValorSMGDISP As Double
                    If PERIODO.IsAnioInicio Then
                        ValorSMGDISP = ValorSMG_ANUAL
                    Else
                        ValorSMGDISP = ValorSMG_ANUAL - CONCEPTO_EX21.AcumuladoAnual
                    End If
                    If ValorSMGDISP < 0 Then ValorSMGDISP = 0

                    If ValorSMGDISP > CONCEPTOS("21").Total Then
                        'Es IMSS
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        'Es IMSS
                        CONCEPTOS("EX21").Total = ValorSMGDISP
                        ' The part of the premium above the remaining ceiling is added to PGR1 and
                        ' to Gravado.
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMGDISP
                        CONCEPTOS("21").Exento = ValorSMGDISP
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                    End If

                Else
                    If ValorSMG_ANUAL > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                        'Es IMSS
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - ValorSMG_ANUAL
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        'Es IMSS
                        CONCEPTOS("EX21").Total = ValorSMG_ANUAL
                        CONCEPTOS("21").Exento = ValorSMG_ANUAL
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                End If

                '======================================================================
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)

            Finally
            End Try
        End Function


        '##############################################################################################
        Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '------------------------------------------------------------------------------------------------------------------
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' When captured, Cap1 is the amount; otherwise the Total already on the concept is
                ' kept. Either way the whole amount is taxable and added to PGR1.
                If CONCEPTOS("21A").Capturado Then
                    CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total
                CONCEPTOS("21A").Exento = 0
                CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento

            Catch ex As Exception
                MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '----------------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '-------------------------------------------------------------------------------------------------------------
                If CONCEPTOS("22").Cap1 <> 0 Then
                    CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
                ElseIf CONCEPTOS("22").Cap2 <> 0 Then
                    CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
                ElseIf CONCEPTOS("22").Cap3 <> 0 Then
                    CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
                End If

                ' No exemption applies: the full Total goes to PGR1 and to Gravado.
                CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total
                CONCEPTOS("22").Exento = 0
                CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento

            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '------------------------------------------------------------------------------------------------------------------
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Captured amount comes from Cap1 only; an uncaptured concept keeps its earlier
                ' Total, which is still added to PGR1.
                If CONCEPTOS("23").Capturado Then
                    CONCEPTOS("23").Total = CONCEPTOS("23").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("23").Total
                CONCEPTOS("23").Exento = 0
                CONCEPTOS("23").Gravado = CONCEPTOS("23").Total - CONCEPTOS("23").Exento

            Catch ex As Exception
                MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-----------------------------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Same first-nonzero rule over Cap1, Cap2, Cap3 as the productivity concept, again
                ' independent of the captured flag.
                If CONCEPTOS("24").Cap1 <> 0 Then
                    CONCEPTOS("24").Total = CONCEPTOS("24").Cap1
                ElseIf CONCEPTOS("24").Cap2 <> 0 Then
                    CONCEPTOS("24").Total = CONCEPTOS("24").Cap2
                ElseIf CONCEPTOS("24").Cap3 <> 0 Then
                    CONCEPTOS("24").Total = CONCEPTOS("24").Cap3
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("24").Total
                CONCEPTOS("24").Exento = 0
                CONCEPTOS("24").Gravado = CONCEPTOS("24").Total - CONCEPTOS("24").Exento

            Catch ex As Exception
                MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Same first-nonzero selection; with all three caps at zero, the existing Total is
                ' what gets added to PGR1.
                If CONCEPTOS("25").Cap1 <> 0 Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap1
                ElseIf CONCEPTOS("25").Cap2 <> 0 Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap2
                ElseIf CONCEPTOS("25").Cap3 <> 0 Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap3
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("25").Total
                CONCEPTOS("25").Exento = 0
                CONCEPTOS("25").Gravado = CONCEPTOS("25").Total - CONCEPTOS("25").Exento

            Catch ex As Exception
                MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)

            Finally
            End Try
        End Function

        '=============================================================================================
        Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' Days in the month of the period start, for example 28 for a non-leap February.
                ' Used only as the prorating base for the general case below.
                Dim NumDiasMes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim Dias_Pagados As Double

                ' Paid days are the totals of DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP and
                ' DIASS, so these concepts must be computed before this routine. For example, 15 +
                ' 0 + 0 + 0 − 2 = 13.
                Dias_Pagados = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
                Dias_Pagados = Dias_Pagados - (CONCEPTOS("DIASF").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASS").Total)

                ' Cap1 is a monthly amount prorated by paid days. Company "008" uses a 30-day
                ' base, factor "C" a 15-day base, and everyone else the calendar days of the
                ' month. For example, Cap1 3000 with 13 paid days gives 1300 on base 30 and 2600
                ' on base 15.
                If CONCEPTOS("27").Capturado Then
                    If TRABAJADOR.ClaveCompania.Trim = "008" Then
                        CONCEPTOS("27").Total = (CONCEPTOS("27").Cap1 / 30) * Dias_Pagados
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("27").Total = (CONCEPTOS("27").Cap1 / 15) * Dias_Pagados
                    Else
                        CONCEPTOS("27").Total = (CONCEPTOS("27").Cap1 / NumDiasMes) * Dias_Pagados
                    End If
                End If

                ' Amount is fully taxable and adds to PGR1; an uncaptured concept contributes its
                ' existing Total.
                CONCEPTOS("PGR1").Total += CONCEPTOS("27").Total
                CONCEPTOS("27").Exento = 0
                CONCEPTOS("27").Gravado = CONCEPTOS("27").Total - CONCEPTOS("27").Exento

            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)

            Finally
            End Try
        End Function
        '==============================================================================================
        Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '--------------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Captured Cap1 is taken as the amount with no prorating; otherwise the earlier
                ' Total remains.
                If CONCEPTOS("27B").Capturado Then
                    CONCEPTOS("27B").Total = CONCEPTOS("27B").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("27B").Total
                CONCEPTOS("27B").Exento = 0
                CONCEPTOS("27B").Gravado = CONCEPTOS("27B").Total - CONCEPTOS("27B").Exento

            Catch ex As Exception
                MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-----------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Total is reset first, so an uncaptured concept contributes zero to PGR1 rather
                ' than a leftover value.
                CONCEPTOS("27D").Total = 0
                If CONCEPTOS("27D").Capturado Then
                    CONCEPTOS("27D").Total = CONCEPTOS("27D").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("27D").Total
                CONCEPTOS("27D").Exento = 0
                CONCEPTOS("27D").Gravado = CONCEPTOS("27D").Total - CONCEPTOS("27D").Exento

            Catch ex As Exception
                MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)

            Finally
            End Try
        End Function

        '##############################################################################################
        Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-----------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Reset-then-capture, as in the transport concept: only a captured Cap1 produces a
                ' nonzero amount.
                CONCEPTOS("27E").Total = 0
                If CONCEPTOS("27E").Capturado Then
                    CONCEPTOS("27E").Total = CONCEPTOS("27E").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("27E").Total
                CONCEPTOS("27E").Exento = 0
                CONCEPTOS("27E").Gravado = CONCEPTOS("27E").Total - CONCEPTOS("27E").Exento

            Catch ex As Exception
                MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)

            Finally
            End Try
        End Function
        '##############################################################################################
        Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '-----------------------------------------------------------------------------------------
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Same reset-then-capture rule; the captured Cap1 is fully taxable and added to
                ' PGR1.
                CONCEPTOS("28").Total = 0
                If CONCEPTOS("28").Capturado Then
                    CONCEPTOS("28").Total = CONCEPTOS("28").Cap1
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("28").Total
                CONCEPTOS("28").Exento = 0
                CONCEPTOS("28").Gravado = CONCEPTOS("28").Total - CONCEPTOS("28").Exento

            Catch ex As Exception
                MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)

            Finally
            End Try
        End Function
#End Region

    End Class
End Namespace
