' Computes payroll concept amounts for one worker and period in a shared concepts collection keyed
' by code, setting each concept's Total, Exento and Gravado and adding to the running PGR1 and
' EXEN totals. p_21_PRIMA_VACACIONAL_ is the entry point for concept 21. It splits a captured
' amount itself, or hands off to the proportional, anniversary or captured variant according to
' company key, category and the global gPARAMS02.TipoPrimaVacacional. The variants cap the exempt
' part at 15 times GetSalarioMinimo_, less what the annual collection has already accumulated in
' EX21 when that collection is passed, and record the exempt part in EX21. The other methods turn
' captured values into fully taxed amounts for concepts 21A through 27D; concepts 20, 20A and the
' day counters must already be computed before the methods that read them run.
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for concept 21. A captured concept is split here without touching EXEN, while a
    ''' non-captured one is computed only by the variant chosen below, and that variant adds EX21 to
    ''' EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim IMPORTE_GRAVADO_PRIMA_VACACIONAL As Double

            ' Exempt ceiling for the whole prima: 15 times GetSalarioMinimo_, so a value of 200
            ' gives a ceiling of 3000.
            IMPORTE_GRAVADO_PRIMA_VACACIONAL = (GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15)

            ' Capture precedence: Cap1 is read as a number of days, Cap2 as a fixed amount, and
            ' when neither is set the total is zero.
            If CONCEPTOS("21").Capturado Then

                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' Days × daily salary × the worker's percentage, so 12 days at 500 with
                    ' f_pvaca 25 gives 1500.
                    CONCEPTOS("21").Total = (CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100))
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                Else
                    CONCEPTOS("21").Total = 0
                End If

                ' A zero total leaves EX21, Exento and Gravado as they were.
                If CONCEPTOS("21").Total <> 0 Then

                    ' When the ceiling exceeds the total, the whole amount is exempt and Gravado
                    ' comes out zero.
                    If IMPORTE_GRAVADO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - IMPORTE_GRAVADO_PRIMA_VACACIONAL)
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else

                        ' Otherwise the exempt part is pinned at the ceiling and only the excess
                        ' is taxed: with a total of 4000 and a ceiling of 3000, Exento is 3000 and
                        ' Gravado is 1000.
                        CONCEPTOS("EX21").Total = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                        CONCEPTOS("21").Exento = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                    End If

                End If

            Else

                ' For company 003 only category C is computed, and always by the anniversary rule;
                ' other 003 categories get nothing from this branch.
                If TRABAJADOR.ClaveCompania.Trim() = "003" And TRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                End If

                ' Every other company follows the global setting; a TipoPrimaVacacional other than
                ' P, A or C computes nothing.
                If TRABAJADOR.ClaveCompania.Trim() <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then     'PROPORCIONAL
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then  'ANIVERSARIO
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then  'CAPTURADA
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are shown and swallowed, so any concept already updated before the failure
            ' keeps its new value.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Proportional rule: the prima is a percentage of concepts 20 and 20A, so both must already
    ''' hold this period's totals.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim IMPORTE_GRAVADO_PRIMA_VACACIONAL As Double
            Dim SALARIO_PRIMA_VACACIONAL As Double
            Dim D_21A As CLS_CONCEPTO

            IMPORTE_GRAVADO_PRIMA_VACACIONAL = (GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15)

            If CONCEPTOS("21").Capturado Then

                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = (CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100))
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is read as a percentage of 20 plus 20A: with 3000 and 1000 and a Cap3
                    ' of 30, the total is 1200.
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                Else
                    CONCEPTOS("21").Total = 0
                End If

            Else

                ' Uses the worker's own percentage, and records the combined days of 20 and 20A in
                ' Cap1: with 3000 and 1000 at 25 percent, the total is 1000.
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                CONCEPTOS("21").Cap1 = CONCEPTOS("20").Cap1 + CONCEPTOS("20A").Cap1

            End If

            ' With an annual collection, the ceiling is shared across the year, and only the part
            ' not already used in EX21 remains exempt.
            If CONCEPTOSANUALES IsNot Nothing Then
                D_21A = CONCEPTOSANUALES("EX21")
                ' In the year's first period nothing has accumulated yet, so the whole ceiling is
                ' available.
                If PERIODO.IsAnioInicio Then
                    SALARIO_PRIMA_VACACIONAL = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                Else
                    ' When the ceiling and the accumulated exempt amount print the same, none of
                    ' the ceiling remains.
                    If IMPORTE_GRAVADO_PRIMA_VACACIONAL.ToString() = D_21A.AcumuladoAnual.ToString() Then
                        SALARIO_PRIMA_VACACIONAL = 0
                    Else
                        SALARIO_PRIMA_VACACIONAL = (IMPORTE_GRAVADO_PRIMA_VACACIONAL - D_21A.AcumuladoAnual)
                    End If
                End If

                ' Once the year has accumulated past the ceiling, the difference is negative and
                ' is floored at zero.
                If SALARIO_PRIMA_VACACIONAL < 0 Then
                    SALARIO_PRIMA_VACACIONAL = 0
                End If

                ' The remaining ceiling covers the whole amount, so it is all exempt and PGR1 is
                ' left unchanged.
                If SALARIO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else

                    ' Partly exempt: the excess over the remaining ceiling goes to PGR1, so with
                    ' 1000 remaining and a total of 1500, Exento is 1000 and PGR1 grows by 500.
                    If SALARIO_PRIMA_VACACIONAL > 0 Then
                        CONCEPTOS("EX21").Total = SALARIO_PRIMA_VACACIONAL
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - SALARIO_PRIMA_VACACIONAL)
                        CONCEPTOS("21").Exento = SALARIO_PRIMA_VACACIONAL
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        ' With no ceiling left, a fixed 0.01 is still recorded as exempt in EX21
                        ' and Exento, while Gravado is set to the full total.
                        CONCEPTOS("EX21").Total = 0.01
                        CONCEPTOS("21").Exento = 0.01
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total
                    End If


                End If

            Else

                ' Without an annual collection, the full 15 × GetSalarioMinimo_ ceiling is
                ' compared against this period's total alone.
                If IMPORTE_GRAVADO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - IMPORTE_GRAVADO_PRIMA_VACACIONAL)
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else

                    CONCEPTOS("EX21").Total = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                    CONCEPTOS("21").Exento = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If
            End If

            ' Adds EX21 to the period's exempt total whichever branch above ran.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Anniversary rule: the prima is paid in the period or month window that contains the
    ''' hire-date anniversary in the period's year.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim bandera As Boolean
            Dim FechaAniversario As Date
            Dim FECHA_INGRESO As Date
            Dim FECHA_INICIAL As Date
            Dim FECHA_FIN As Date
            Dim IMPORTE_GRAVADO_PRIMA_VACACIONAL As Double
            Dim D_21A As CLS_CONCEPTO
            Dim SALARIO_PRIMA_VACACIONAL As Double
            Dim totAños As Double
            Dim DiasVacaciones As Integer
            Dim PorcVacaciones As Integer
            Dim IMPORTE_PRIMA_VACACIONAL_DIAS As Integer

            bandera = False

            ' Company 003 with category S is computed by the proportional rule instead, and its
            ' EXEN update happens there.
            If TRABAJADOR.ClaveCompania.Trim() = "003" And TRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                Exit Function
            End If

            IMPORTE_GRAVADO_PRIMA_VACACIONAL = (GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15)
            ' A hire date equal to the default Date value counts as unset, and FechaAlta is used
            ' instead.
            FECHA_INGRESO = IIf(TRABAJADOR.FechaIngreso = #12:00:00 AM#, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

            'Si fecha de Ingreso es 29 de febrero checar si es bisiesto
            If (Not PERIODO.IsBisiesto) And (FECHA_INGRESO.Day.ToString() = "29") And (FECHA_INGRESO.Month.ToString() = "2") Then
                ' Moves a 29 February hire date back to the 28th in non-leap years, so that
                ' building the anniversary date does not throw.
                FECHA_INGRESO = FECHA_INGRESO.AddDays(-1)
            End If

            ' The anniversary and the month window below are built from their parts, whatever the
            ' culture.
            FechaAniversario = New Date(PERIODO.Ejercicio, FECHA_INGRESO.Month, FECHA_INGRESO.Day)

            ' PA uses the period's own dates as the window and always allows payment.
            If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                FECHA_INICIAL = PERIODO.FechaInicial
                FECHA_FIN = PERIODO.FechaFinal
                bandera = True
            End If

            ' IM and FM use the whole accumulation month as the window, but allow payment only in
            ' that month's first period (IM) or last period (FM); any other frequency leaves
            ' bandera False, and nothing is paid.
            If (gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM") Then
                FECHA_INICIAL = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, 1)
                FECHA_FIN = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, PERIODO.Dias_Mes)

                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                    bandera = True
                End If

                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    bandera = True
                End If

            End If

            ' Both values are held as Integer, so a fractional source value is rounded on
            ' assignment.
            DiasVacaciones = TRABAJADOR.f_vaca
            PorcVacaciones = TRABAJADOR.f_pvaca

            ' Pays only for workers hired before the window and whose anniversary falls inside it:
            ' hired 10 March of an earlier year, a 1–15 March window qualifies, but a 16–31 March
            ' window does not.
            If bandera And (FECHA_INGRESO < FECHA_INICIAL) And (FECHA_INICIAL <= CDate(FechaAniversario)) And (FECHA_FIN >= CDate(FechaAniversario)) Then

                ' Whole years of service plus one, measured to two months before the period start:
                ' 800 days gives 2.19, which truncates to 2 and becomes 3.
                totAños = DateDiff(DateInterval.Day, FECHA_INGRESO, PERIODO.FechaInicial.AddMonths(-2)) / 365  'sep 21

                totAños = Decimal.Truncate(totAños)
                totAños = totAños + 1
                ' Vacation days × daily salary × percentage, so 12 days at 500 with 25 percent
                ' gives 1500; Cap1 keeps the days.
                CONCEPTOS("21").Total = DiasVacaciones * TRABAJADOR.SueldoDiario * (PorcVacaciones / 100)
                CONCEPTOS("21").Cap1 = DiasVacaciones

                ' Company 009 pays pro rata: Cap3 holds the daily share of the full amount, and
                ' Total is replaced by that share times the counted days.
                If TRABAJADOR.ClaveCompania.Trim() = "009" Then
                    CONCEPTOS("21").Cap3 = CONCEPTOS("21").Total / 365

                    ' Bitwise And with the Boolean, where True is all bits set, keeps the day
                    ' count when the period ends on or after this year's anniversary and yields 0
                    ' otherwise.
                    IMPORTE_PRIMA_VACACIONAL_DIAS = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(PERIODO.Ejercicio, FECHA_INGRESO.Month, FECHA_INGRESO.Day)) And (PERIODO.FechaFinal >= New Date(PERIODO.Ejercicio, FECHA_INGRESO.Month, FECHA_INGRESO.Day))
                    ' At most one full year of days is paid, so 1500 / 365 × 365 gives back the
                    ' full 1500.
                    If IMPORTE_PRIMA_VACACIONAL_DIAS > 365 Then IMPORTE_PRIMA_VACACIONAL_DIAS = 365
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3 * IMPORTE_PRIMA_VACACIONAL_DIAS

                End If

                ' Same remaining-ceiling split as the proportional rule, but here the taxed excess
                ' is not added to PGR1.
                If CONCEPTOSANUALES IsNot Nothing Then
                    D_21A = CONCEPTOSANUALES("EX21")

                    If PERIODO.IsAnioInicio Then
                        SALARIO_PRIMA_VACACIONAL = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                    Else
                        If IMPORTE_GRAVADO_PRIMA_VACACIONAL.ToString().Trim() = D_21A.AcumuladoAnual.ToString().Trim() Then
                            SALARIO_PRIMA_VACACIONAL = 0
                        Else
                            SALARIO_PRIMA_VACACIONAL = (IMPORTE_GRAVADO_PRIMA_VACACIONAL - D_21A.AcumuladoAnual)
                        End If
                    End If

                    If SALARIO_PRIMA_VACACIONAL < 0 Then
                        SALARIO_PRIMA_VACACIONAL = 0
                    End If

                    If SALARIO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else

                        If SALARIO_PRIMA_VACACIONAL > 0 Then
                            CONCEPTOS("EX21").Total = SALARIO_PRIMA_VACACIONAL
                            CONCEPTOS("21").Exento = SALARIO_PRIMA_VACACIONAL
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        ElseIf SALARIO_PRIMA_VACACIONAL = 0 Then
                            CONCEPTOS("EX21").Total = 0.01
                            CONCEPTOS("21").Exento = 0.01
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        End If


                    End If

                Else

                    ' With no annual data, the excess over the ceiling is taxed and added to PGR1:
                    ' a total of 4000 with a ceiling of 3000 puts 1000 into PGR1.
                    If CONCEPTOS("21").Total > IMPORTE_GRAVADO_PRIMA_VACACIONAL Then
                        CONCEPTOS("EX21").Total = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                        D_21A = CONCEPTOS("PGR1")
                        D_21A.Total = D_21A.Total + (CONCEPTOS("21").Total - IMPORTE_GRAVADO_PRIMA_VACACIONAL)
                        CONCEPTOS("21").Exento = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else

                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                End If

            End If

            ' Runs even when no anniversary fell in the window, so EX21.Total as it stood before
            ' the call is what gets added then.
            D_21A = CONCEPTOS("EXEN")
            D_21A.Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Captured rule: the amount comes only from captured values; when the concept is not marked
    ''' captured, its existing Total is used unchanged.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim IMPORTE_GRAVADO_PRIMA_VACACIONAL As Double
            Dim SALARIO_PRIMA_VACACIONAL As Double
            Dim D_21A As CLS_CONCEPTO

            IMPORTE_GRAVADO_PRIMA_VACACIONAL = (GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15)

            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' Cap2 is overwritten with the worker's percentage before use, so a captured
                    ' Cap2 is ignored here.
                    CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)
                Else
                    ' Without days, Cap3 is taken as the full amount.
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3
                End If
            End If

            If CONCEPTOSANUALES IsNot Nothing Then
                D_21A = CONCEPTOSANUALES("EX21")
                If PERIODO.IsAnioInicio Then
                    SALARIO_PRIMA_VACACIONAL = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                Else
                    ' Unlike the other variants, there is no text comparison here; the subtraction
                    ' and the zero floor below handle an exhausted ceiling.
                    SALARIO_PRIMA_VACACIONAL = (IMPORTE_GRAVADO_PRIMA_VACACIONAL - D_21A.AcumuladoAnual)
                End If

                If SALARIO_PRIMA_VACACIONAL < 0 Then
                    SALARIO_PRIMA_VACACIONAL = 0
                End If

                If SALARIO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    ' When the remaining ceiling is zero, nothing is exempt and the whole total
                    ' goes to PGR1.
                    CONCEPTOS("EX21").Total = SALARIO_PRIMA_VACACIONAL
                    D_21A = CONCEPTOS("PGR1")
                    D_21A.Total = D_21A.Total + (CONCEPTOS("21").Total - SALARIO_PRIMA_VACACIONAL)
                    CONCEPTOS("21").Exento = SALARIO_PRIMA_VACACIONAL
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else

                ' Same split against the full ceiling as in the proportional rule without annual
                ' data.
                If IMPORTE_GRAVADO_PRIMA_VACACIONAL > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    D_21A = CONCEPTOS("PGR1")
                    D_21A.Total = D_21A.Total + (CONCEPTOS("21").Total - IMPORTE_GRAVADO_PRIMA_VACACIONAL)
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else

                    CONCEPTOS("EX21").Total = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                    CONCEPTOS("21").Exento = IMPORTE_GRAVADO_PRIMA_VACACIONAL
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If

            End If

            ' EX21 is added to the period's exempt total on every path through this method.
            D_21A = CONCEPTOS("EXEN")
            D_21A.Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Concept 21A is always fully taxed; a captured Cap1 replaces its total, otherwise the
    ''' existing Total is kept.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Caso Espirit
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("21A").Capturado Then
                CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1
            End If

            ' Added to PGR1 whether or not it was captured.
            CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total
            CONCEPTOS("21A").Exento = 0
            CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 22 takes the first non-zero of Cap1, Cap2 and Cap3; when all are zero, the existing
    ''' Total is kept and still added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
                       mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("22").Cap1 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            ElseIf CONCEPTOS("22").Cap2 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
            ElseIf CONCEPTOS("22").Cap3 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total
            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 23 takes Cap1 when captured and is fully taxed and added to PGR1.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, _
                   mPERIODO As CLS_PERIODO, _
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("23").Capturado Then
                CONCEPTOS("23").Total = CONCEPTOS("23").Cap1
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("23").Total
            CONCEPTOS("23").Exento = 0
            CONCEPTOS("23").Gravado = CONCEPTOS("23").Total - CONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 24 stores the captured Cap1 as a negative total, so Gravado is negative too; it is
    ''' not added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, _
                   mPERIODO As CLS_PERIODO, _
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("24").Capturado Then
                CONCEPTOS("24").Total = CONCEPTOS("24").Cap1 * -1
            End If

            CONCEPTOS("24").Exento = 0
            CONCEPTOS("24").Gravado = CONCEPTOS("24").Total - CONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 25 follows the same Cap1, Cap2, Cap3 precedence as concept 22 and is fully taxed.
    ''' </summary>
    Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, _
                 mPERIODO As CLS_PERIODO, _
                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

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
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 27 pays the captured monthly amount in proportion to days actually worked; the
    ''' day-counter concepts must already be computed for this period.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, _
                mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Days in the month of the period's start date, used as the divisor for the general
            ' case: 28 for February in a non-leap year.
            Dim diasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DI_IMSS As Double

            'El concepto de ayuda se paga solo los dias que labora en el mes. Los dias de vacaciones (tomados)
            'los dias de incapacidad, y ausentismo van reducidos del pago. es decir, que solo se pagan los dias que
            'si labora. ejemplo, el apoyo es de 60.00 y labora 15 dias (del 1 al 15) se paga la mitad 30.00
            DI_IMSS = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            ' Worked days are the validity, vacation, SEPD and DPEND counts minus the DIASF, DIASP
            ' and DIASS counts.
            DI_IMSS = DI_IMSS - (CONCEPTOS("DIASF").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASS").Total)

            If CONCEPTOS("27").Capturado Then

                ' The divisor is 30 for company 008, 15 for category C, and otherwise the month's
                ' length: 900 for company 008 with 28 worked days gives 840.
                If TRABAJADOR.ClaveCompania.Trim() = "008" Then
                    CONCEPTOS("27").Total = (((CONCEPTOS("27").Cap1 / 30) * DI_IMSS))
                ElseIf TRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    CONCEPTOS("27").Total = (((CONCEPTOS("27").Cap1 / 15) * DI_IMSS))
                Else
                    CONCEPTOS("27").Total = (((CONCEPTOS("27").Cap1 / diasMes) * DI_IMSS))
                End If

            End If

            ' When the concept is not captured, its existing Total is still added to PGR1 and
            ' taxed.
            CONCEPTOS("PGR1").Total += CONCEPTOS("27").Total
            CONCEPTOS("27").Exento = 0
            CONCEPTOS("27").Gravado = CONCEPTOS("27").Total - CONCEPTOS("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 27B takes Cap1 when captured, otherwise keeps its Total, and is fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, _
                mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("27B").Capturado Then
                CONCEPTOS("27B").Total = CONCEPTOS("27B").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("27B").Total
            CONCEPTOS("27B").Exento = 0
            CONCEPTOS("27B").Gravado = CONCEPTOS("27B").Total - CONCEPTOS("27B").Exento

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)

        End Try

    End Function

    Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, _
                mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Unlike 27B, the total is reset first, so a non-captured 27D always contributes zero.
            CONCEPTOS("27D").Total = 0

            If CONCEPTOS("27D").Capturado Then
                CONCEPTOS("27D").Total = CONCEPTOS("27D").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("27D").Total
            CONCEPTOS("27D").Exento = 0
            CONCEPTOS("27D").Gravado = CONCEPTOS("27D").Total - CONCEPTOS("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)

        End Try

    End Function

End Class
