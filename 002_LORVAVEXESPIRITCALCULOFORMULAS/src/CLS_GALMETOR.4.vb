' Computes payroll concepts for one worker and period by writing Total, Exento and Gravado on
' entries of a shared concept collection keyed by code strings. The concept 21 entry point either
' prices a captured premium itself or, based on company key, category and the global
' TipoPrimaVacacional, hands off to the proportional, anniversary or captured routine. Each
' premium routine caps the exempt part at fifteen times GetSalarioMinimo_, reduced by the year's
' accumulated EX21 when an annual collection is passed. Most other routines take a captured
' amount, add it to PGR1 and mark it fully taxed. No function returns a value: results exist only
' in the collections passed in, and any exception is shown in a message box rather than raised,
' leaving earlier writes in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for concept 21. A captured premium is priced and split here. Otherwise the call
    ''' goes to one of the other routines. Unlike those routines, the captured branch here does not
    ''' add EX21 into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exempt cap is fifteen times the value from GetSalarioMinimo_. For example, a
            ' return of 100 gives a cap of 1500.
            Dim SBCOTIZA_BASE As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15


            If CONCEPTOS("21").Capturado Then
                ' "Cap1 = 0 = False" reads as (Cap1 = 0) = False, so it is true for any non-zero
                ' Cap1. Cap1 wins over Cap2. Example: Cap1 10, SueldoDiario 200 and f_pvaca 25
                ' give 10 * 200 * 0.25 = 500.
                If CONCEPTOS("21").Cap1 = 0 = False Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                Else
                    If CONCEPTOS("21").Cap2 = 0 = False Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap2

                    Else
                        CONCEPTOS("21").Total = 0
                    End If
                End If

                ' A zero total skips the split, so EX21, Exento and Gravado keep whatever values
                ' they already held.
                If CONCEPTOS("21").Total = 0 = False Then
                    ' When the cap exceeds the premium, the whole premium is exempt. With cap 1500
                    ' and total 500, Exento is 500 and Gravado is 0.
                    If SBCOTIZA_BASE > CONCEPTOS("21").Total = True Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - SBCOTIZA_BASE
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        ' Otherwise the exempt part is fixed at the cap and the rest is taxed. A
                        ' total of 2000 against a cap of 1500 leaves Gravado at 500; PGR1 is not
                        ' touched in this branch.
                        CONCEPTOS("EX21").Total = SBCOTIZA_BASE
                        CONCEPTOS("21").Exento = SBCOTIZA_BASE
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' "And" does not short-circuit, so both Trim calls always run. Company "003" with
                ' category "C" is the only path here to the anniversary routine.
                If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor.Trim = "C" = True Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                End If
                ' Only companies other than "003" consult TipoPrimaVacacional. A value other than
                ' "P", "A" or "C" computes nothing. Company "003" with a category other than "C"
                ' also computes nothing.
                If TRABAJADOR.ClaveCompania.Trim = "003" = False Then
                    If gPARAMS02.TipoPrimaVacacional = "P" = True Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" = True Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" = True Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    End If

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the premium as a percentage of the vacation amounts in concepts 20 and 20A. Those
    ''' concepts must already be computed in this run, or their stale totals are used.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim SBCOTIZA_BASE As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim EX21 As Double

            ' Captured values are tried in order: Cap1 as days at the daily salary, Cap2 as a
            ' fixed amount, and Cap3 as a percentage of 20 plus 20A.
            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 = 0 = False Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                Else
                    If CONCEPTOS("21").Cap2 = 0 = False Then
                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                    Else
                        If CONCEPTOS("21").Cap3 = 0 = False Then
                            ' Example: 20 at 1000, 20A at 200 and Cap3 at 25 give (1000 + 200) *
                            ' 0.25 = 300.
                            CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                        Else
                            CONCEPTOS("21").Total = 0
                        End If

                    End If
                End If
            Else
                '-----------------------------------------PS
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                ' Cap1 of concept 21 is overwritten with the sum of Cap1 from 20 and 20A, so the
                ' record shows the same base quantity the total was priced on.
                CONCEPTOS("21").Cap1 = (CONCEPTOS("20").Cap1 + CONCEPTOS("20A").Cap1)
                '------------------------------------------PS-FIN
            End If

            ' With an annual collection, the exemption left for this payment is the cap minus the
            ' EX21 already accumulated this year. The first period of the year gets the full cap.
            If CONCEPTOSANUALES IsNot Nothing Then
                With CONCEPTOSANUALES("EX21")
                    If PERIODO.IsAnioInicio Then
                        EX21 = SBCOTIZA_BASE
                    Else
                        ' Equality is tested on the text forms, so only an identical rendering
                        ' yields zero. Otherwise the subtraction runs, and a negative result is
                        ' clamped to zero below.
                        If SBCOTIZA_BASE.ToString = .AcumuladoAnual.ToString = True Then
                            EX21 = 0
                        Else
                            EX21 = SBCOTIZA_BASE - .AcumuladoAnual
                        End If
                    End If
                End With


                If EX21 < 0 Then
                    EX21 = 0
                End If

                ' With 800 of exemption left and a total of 500, everything is exempt. With 300
                ' left and a total of 500, Exento is 300, Gravado is 200, and PGR1 grows by 200.
                If EX21 > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    If EX21 > 0 Then
                        CONCEPTOS("EX21").Total = EX21
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - EX21
                        CONCEPTOS("21").Exento = EX21
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        ' When no exemption remains, Exento and EX21 are set to 0.01 while Gravado
                        ' keeps the whole Total, and PGR1 is not incremented.
                        CONCEPTOS("EX21").Total = 0.01
                        CONCEPTOS("21").Exento = 0.01
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total
                    End If
                End If
            Else

                ' Without an annual collection, the split follows the entry point. A zero Total
                ' fails the "> 0" test and takes the else branch, which sets the exempt amount to
                ' the cap.
                If SBCOTIZA_BASE > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 = True Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - SBCOTIZA_BASE
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = SBCOTIZA_BASE
                    CONCEPTOS("21").Exento = SBCOTIZA_BASE
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If
            ' EXEN accumulates EX21 on every call, so running this routine twice in one
            ' calculation adds the exemption twice.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the premium only in the pay window that contains the worker's anniversary day in the
    ''' period year. Frecuencia_PrimaVac sets that window.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIAS_MES As Integer = 0
            Dim FechaInicio As Date
            Dim FechaBuscar As String
            Dim FechaIni_Toma As Date
            Dim FechaFin_Toma As Date
            Dim vac_pag As Integer = 0
            Dim exist_pv As Boolean = False
            Dim CONCEPTO As CLS_CONCEPTO

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Company "003" with category "S" is priced proportionally instead. CategoriaFactor is
            ' not trimmed in this comparison, unlike at the entry point.
            If TRABAJADOR.ClaveCompania.Trim = "003" = True And TRABAJADOR.CategoriaFactor = "S" = True Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else

                Dim SBCOTIZA_BASE As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15

                ' FechaIngreso is used unless it equals the empty time-only Date value, in which
                ' case FechaAlta is used. IIf evaluates both arguments before choosing.
                FechaInicio = IIf(TRABAJADOR.FechaIngreso = #12:00:00 AM#, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)
                ' In a non-leap period year, a start on 29 February is moved to the 28th so the
                ' anniversary text and the Date built later stay valid. That Date depends on
                ' IsBisiesto agreeing with Ejercicio.
                If PERIODO.IsBisiesto = False And FechaInicio.Day.ToString = "29" And FechaInicio.Month.ToString = "2" = True Then
                    FechaInicio = FechaInicio.AddDays(-1)
                End If
                ' FechaBuscar is text in day/month/year order. For example, day 15 and month 7
                ' give "15/7/" followed by the period year. It is converted when compared with the
                ' window dates below.
                FechaBuscar = FechaInicio.Day.ToString & "/" & FechaInicio.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim

                ' "PA" makes the window the period itself, and every period is eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" = True Then
                    FechaIni_Toma = PERIODO.FechaInicial
                    FechaFin_Toma = PERIODO.FechaFinal
                    exist_pv = True
                End If

                ' "IM" and "FM" make the window the whole MesAcumula month, built from text. Only
                ' the month's first period ("IM") or last period ("FM") is eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" = True Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" = True Then
                    FechaIni_Toma = "1/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                    FechaFin_Toma = PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                    If PERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then exist_pv = True
                    If PERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then exist_pv = True
                End If

                ' vac_pag receives f_vaca as the day count. DIAS_MES receives f_pvaca, which is
                ' used as a percentage below.
                vac_pag = TRABAJADOR.f_vaca
                DIAS_MES = TRABAJADOR.f_pvaca


                ' Payment needs an eligible period, a start date before the window opens, and the
                ' anniversary inside the window. A worker whose start falls inside the window is
                ' not paid. Without payment, only the EXEN addition below runs.
                If exist_pv And FechaInicio < FechaIni_Toma And FechaIni_Toma <= FechaBuscar And FechaFin_Toma >= FechaBuscar Then


                    Dim EX21 As Double
                    'Se hace un ajuste a la formula por q la busqueda de las primas siempre es hasta antes del periodo que se consulta


                    EX21 = DateDiff(DateInterval.Day, FechaInicio, PERIODO.FechaInicial.AddMonths(-2)) / 365
                    EX21 = Convert.ToDouble(Decimal.Truncate(EX21))
                    EX21 += 1

                    ' Example: 12 days, daily salary 200 and f_pvaca 25 give 12 * 200 * 0.25 =
                    ' 600. Cap1 keeps the day count.
                    CONCEPTOS("21").Total = vac_pag * TRABAJADOR.SueldoDiario * (DIAS_MES / 100)
                    CONCEPTOS("21").Cap1 = vac_pag

                    ' The total is spread as a daily share (Cap3 = Total / 365) and multiplied by
                    ' DiasTrans. DiasTrans stays 0 until the period end reaches the period year's
                    ' anniversary, so the total is 0 before then; the days from 16/01/2014 count up
                    ' to 365. Example: Total 900 gives Cap3 of about 2.466 per day.
                    If TRABAJADOR.ClaveCompania.Trim = "009" Then
                        CONCEPTOS("21").Cap3 = CONCEPTOS("21").Total / 365

                        ' The anniversary is built from the adjusted start month and day, so the
                        ' February adjustment above keeps this constructor from throwing.
                        Dim dAniversario As Date = New Date(PERIODO.Ejercicio, FechaInicio.Month, FechaInicio.Day)
                        Dim DiasPendientes As Integer = Math.Min(365, DateDiff(DateInterval.Day, New Date(2014, 1, 16), dAniversario))
                        Dim DiasTrans As Integer

                        If PERIODO.FechaFinal >= dAniversario Then DiasTrans = DiasPendientes

                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap3 * DiasTrans

                    End If
                    ' Same remaining-exemption logic as the proportional routine, but with trimmed
                    ' text comparison. Here the taxed excess is not added to PGR1.
                    If CONCEPTOSANUALES IsNot Nothing Then
                        With CONCEPTOSANUALES("EX21")
                            If PERIODO.IsAnioInicio Then
                                EX21 = SBCOTIZA_BASE
                            Else
                                Dim exen As String = SBCOTIZA_BASE.ToString.Trim
                                If exen = CStr(.AcumuladoAnual.ToString.Trim) Then
                                    EX21 = 0
                                Else
                                    EX21 = SBCOTIZA_BASE - .AcumuladoAnual
                                End If
                            End If
                        End With


                        If EX21 < 0 Then EX21 = 0

                        If EX21 > CONCEPTOS("21").Total Then
                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        Else
                            If EX21 > 0 Then
                                CONCEPTOS("EX21").Total = EX21
                                CONCEPTOS("21").Exento = EX21
                                CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                            Else
                                ' EX21 was clamped at zero above, so this branch covers exactly
                                ' zero remaining exemption. It records 0.01 as exempt and the
                                ' total minus 0.01 as taxed.
                                If EX21 = 0 Then
                                    CONCEPTOS("EX21").Total = 0.01
                                    CONCEPTOS("21").Exento = 0.01
                                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                                End If
                            End If
                        End If
                    Else
                        ' Without an annual collection, the exempt part is the smaller of total
                        ' and cap, and only the excess reaches PGR1. For example, a total of 2000
                        ' with a cap of 1500 gives Exento 1500 and PGR1 plus 500.
                        CONCEPTOS("EX21").Total = Math.Min(CONCEPTOS("21").Total, SBCOTIZA_BASE)
                        CONCEPTO = CONCEPTOS("PGR1")
                        CONCEPTO.Total += CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("EX21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
                ' This runs even when no premium was paid this period, adding whatever EX21
                ' already holds.
                CONCEPTO = CONCEPTOS("EXEN")
                CONCEPTO.Total += CONCEPTOS("EX21").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices a premium captured per worker. A non-captured concept keeps its existing Total and is
    ''' still split against the exemption.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim SBCOTIZA_BASE As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim EX21 As Double

            If CONCEPTOS("21").Capturado Then

                If CONCEPTOS("21").Cap1 = 0 = False Then
                    ' Cap2 is overwritten with f_pvaca, so the stored record shows the percentage
                    ' actually applied. Without Cap1, Cap3 is taken as the amount.
                    CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)
                Else
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3

                End If
            End If
            If CONCEPTOSANUALES IsNot Nothing Then
                With CONCEPTOSANUALES("EX21")
                    If PERIODO.IsAnioInicio Then
                        EX21 = SBCOTIZA_BASE
                    Else
                        ' No text-equality check here. The difference is only clamped at zero
                        ' below.
                        EX21 = SBCOTIZA_BASE - .AcumuladoAnual
                    End If
                End With

                If EX21 < 0 Then
                    EX21 = 0
                End If

                ' There is no 0.01 floor in this routine. With no exemption left, EX21 is 0, and
                ' the whole total is taxed and added to PGR1.
                If EX21 > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = EX21
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - EX21
                    CONCEPTOS("21").Exento = EX21
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                If SBCOTIZA_BASE > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 = True Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - SBCOTIZA_BASE
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = SBCOTIZA_BASE
                    CONCEPTOS("21").Exento = SBCOTIZA_BASE
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If

            ' Adds this call's exemption to the EXEN running total, as the other premium routines
            ' do.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prior-year premium: the captured Cap1 becomes the amount, fully taxable. A non-captured
    ''' concept keeps its previous Total, which is still added to PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("21A").Capturado Then CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total
            CONCEPTOS("21A").Exento = 0
            CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Takes the first non-zero of Cap1, Cap2 and Cap3 whether or not the concept is
            ' captured. If all are zero, Total is left as it was.
            If CONCEPTOS("22").Cap1 = 0 = False Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            Else
                If CONCEPTOS("22").Cap2 = 0 = False Then
                    CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
                Else
                    If CONCEPTOS("22").Cap3 = 0 = False Then
                        CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
                    End If
                End If
            End If


            CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total
            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same pattern as 21A: the captured Cap1 is added to PGR1 and is fully taxable.
            If CONCEPTOS("23").Capturado Then CONCEPTOS("23").Total = CONCEPTOS("23").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("23").Total
            CONCEPTOS("23").Exento = 0
            CONCEPTOS("23").Gravado = CONCEPTOS("23").Total - CONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The captured Cap1 is stored negated, so 250 becomes -250. Unlike the other concepts
            ' here, it is not added to PGR1.
            If CONCEPTOS("24").Capturado Then CONCEPTOS("24").Total = CONCEPTOS("24").Cap1 * -1
            CONCEPTOS("24").Exento = 0
            CONCEPTOS("24").Gravado = CONCEPTOS("24").Total - CONCEPTOS("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same precedence as concept 22: the first non-zero of Cap1, Cap2 and Cap3, ignoring
            ' Capturado.
            If CONCEPTOS("25").Cap1 = 0 = False Then
                CONCEPTOS("25").Total = CONCEPTOS("25").Cap1
            Else
                If CONCEPTOS("25").Cap2 = 0 = False Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap2
                Else
                    If CONCEPTOS("25").Cap3 = 0 = False Then
                        CONCEPTOS("25").Total = CONCEPTOS("25").Cap3
                    End If
                End If
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("25").Total
            CONCEPTOS("25").Exento = 0
            CONCEPTOS("25").Gravado = CONCEPTOS("25").Total - CONCEPTOS("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Used as the divisor only for the last fallback below. It is the length of the month
            ' containing FechaInicial.
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Days to pay are the paid-day concepts minus the absence concepts. Those counters
            ' must already be filled in this run.
            Dim Dias_Pagar As Double = (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total) - (CONCEPTOS("DIASF").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASS").Total)

            If CONCEPTOS("27").Capturado Then
                ' The monthly amount is prorated by a divisor: 30 for company "008", 15 for
                ' category "C", and otherwise the days in the month. Example: Cap1 3000 with 15
                ' days to pay gives 1500 for "008" and 3000 for "C".
                If TRABAJADOR.ClaveCompania.Trim = "008" = True Then
                    CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / 30 * Dias_Pagar
                Else
                    If TRABAJADOR.CategoriaFactor.Trim = "C" = True Then
                        CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / 15 * Dias_Pagar
                    Else
                        CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / DiasDelMes * Dias_Pagar
                    End If
                End If
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("27").Total
            CONCEPTOS("27").Exento = 0
            CONCEPTOS("27").Gravado = CONCEPTOS("27").Total - CONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 becomes the amount. Otherwise the earlier Total is kept and still
            ' added to PGR1.
            If CONCEPTOS("27B").Capturado Then CONCEPTOS("27B").Total = CONCEPTOS("27B").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("27B").Total
            CONCEPTOS("27B").Exento = 0
            CONCEPTOS("27B").Gravado = CONCEPTOS("27B").Total - CONCEPTOS("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Total is reset first, so a non-captured transport aid contributes 0 instead of a
            ' leftover value.
            CONCEPTOS("27D").Total = 0
            If CONCEPTOS("27D").Capturado Then CONCEPTOS("27D").Total = CONCEPTOS("27D").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("27D").Total
            CONCEPTOS("27D").Exento = 0
            CONCEPTOS("27D").Gravado = CONCEPTOS("27D").Total - CONCEPTOS("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
End Class
