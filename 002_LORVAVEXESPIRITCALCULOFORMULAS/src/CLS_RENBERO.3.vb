' Computes payroll concepts in a shared collection keyed by concept code: the vacation premium
' (21, 21A), bonuses and allowances (22, 23, 25, 27, 27B, 27D) and a negative overpayment discount
' (24). Each method writes Total, Exento and Gravado on its entry, and most perceptions add their
' taxable amount to the running PGR1 entry. The vacation premium is split against an exempt cap of
' fifteen daily minimum wages from GetSalarioMinimo_, reduced by EX21's yearly accumulation when
' an annual collection is passed; the exempt part lands in EX21 and is summed into EXEN.
' p_21_PRIMA_VACACIONAL_ routes to the proportional, anniversary or captured variant. Every method
' catches its own exceptions, shows them in a message box under its own name, and leaves any
' earlier writes to the collection in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region "PERCEPCIONES(Funciones adicionales)"

    ''' <summary>
    ''' Entry point for concept 21. A captured entry is priced here and split against the flat cap,
    ''' ignoring any annual accumulation. An uncaptured entry is handed to a variant method chosen
    ''' by company key, CategoriaFactor and gPARAMS02.TipoPrimaVacacional. With key "003" and a
    ''' category other than "C", or with a TipoPrimaVacacional other than "P", "A" or "C", no
    ''' variant runs and the concept is left as it was.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        'Pero ojo con esto porque no auste sobre los porcentajes si no sobre la cantidad de diaas.

        Try
            With mCONCEPTOS
                ' GetSalarioMinimo_ gives a daily amount, and times 15 it becomes the exempt
                ' ceiling; for example, a daily minimum of 200 gives 3000.
                Dim SalarioMinimo15 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then
                    ' Cap1 is taken as a day count: 10 days at a SueldoDiario of 400 with f_pvaca
                    ' 25 gives 10 × 400 × 0.25 = 1000. Cap2 is a fixed amount, used only when Cap1
                    ' is zero.
                    If .Item("21").Cap1 <> 0.0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0.0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0.0
                        End If
                    End If
                    ' A zero total skips the split, so EX21, Exento and Gravado keep whatever they
                    ' held. This branch does not add EX21 into EXEN, while the variant methods do.
                    If .Item("21").Total <> 0.0 Then
                        ' With a cap of 3000, a total of 1000 is all exempt and Gravado is 0. A
                        ' total of 4000 puts 3000 in EX21 and Exento and adds the 1000 excess to
                        ' PGR1 and Gravado.
                        If SalarioMinimo15 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = SalarioMinimo15
                            .Item("PGR1").Total += .Item("21").Total - SalarioMinimo15
                            .Item("21").Exento = SalarioMinimo15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    'FIN DE PVACACI
                Else
                    'TOCA LA PRIMA VACACIONAL ANIVERSARIO
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then 'ESTA VALIDACIÓN
                        ' The letters are compared exactly, without Trim.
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
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Proportional premium: derives the premium from the vacation amounts already computed in
    ''' concepts 20 and 20A, so those must be calculated earlier in the same run. A captured entry
    ''' overrides this with days (Cap1), a fixed amount (Cap2) or a percentage of 20 plus 20A
    ''' (Cap3), tried in that order.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim SalarioMinimo15 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0.0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0.0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0.0 Then
                                ' Cap3 is a percent of the vacation pay: with 20 at 1500, 20A at 0
                                ' and Cap3 at 25, the total is 375.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0.0
                            End If
                        End If
                    End If
                Else
                    ' Same percent rule using f_pvaca. Cap1 is overwritten with the summed day
                    ' counts of 20 and 20A.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                ' With the annual collection, the exemption available this period is whatever
                ' remains of the yearly cap after the exempt amount already accumulated in EX21.
                ' Without it, the full cap applies to each period.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mCON21 As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                    Dim SalMin As Double = 0
                    ' In the year's first period the accumulation is ignored and the full cap is
                    ' available. Otherwise, equal text forms of cap and accumulation give zero
                    ' remaining; for example, a cap of 3000 and an AcumuladoAnual of 2500 leave
                    ' 500.
                    If mPERIODO.IsAnioInicio = True Then
                        SalMin = SalarioMinimo15
                    Else
                        If SalarioMinimo15.ToString = mCON21.AcumuladoAnual.ToString Then
                            SalMin = 0
                        Else
                            SalMin = SalarioMinimo15 - mCON21.AcumuladoAnual
                        End If
                    End If
                    ' An accumulation above the cap would give a negative remainder; clamping
                    ' keeps it at zero, so the 0.01 branch handles that case.
                    If SalMin < 0 Then SalMin = 0
                    ' With 500 remaining, a total of 400 is fully exempt. A total of 800 records
                    ' 500 as exempt and adds 300 to PGR1 and Gravado.
                    If SalMin > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If SalMin > 0 Then
                            .Item("EX21").Total = SalMin
                            .Item("PGR1").Total += .Item("21").Total - SalMin
                            .Item("21").Exento = SalMin
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' With no cap left, 0.01 is still recorded as exempt and Gravado
                            ' takes the rest of the total.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = Math.Max(0, .Item("21").Total - .Item("21").Exento)
                            .Item("PGR1").Total += .Item("21").Gravado
                        End If
                    End If

                Else
                    ' Without annual data, a total strictly between zero and the cap is fully
                    ' exempt. Otherwise EX21 and Exento are set to the whole cap, and PGR1 grows
                    ' only by any excess above it.
                    If SalarioMinimo15 > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SalarioMinimo15
                        If .Item("21").Total > SalarioMinimo15 Then .Item("PGR1").Total += .Item("21").Total - SalarioMinimo15
                        .Item("21").Exento = SalarioMinimo15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN is a running sum across concepts, so each call adds EX21 again; calling
                ' this twice in one run counts the exemption twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Anniversary premium: pays the yearly premium only in the period whose accumulation window
    ''' contains the hire-date anniversary within the fiscal year. With company key "003" and
    ''' CategoriaFactor "S", it defers entirely to the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vFlagFechaAniv As Boolean = False
        Dim mPRIMA_ANIVERSARIO As Integer = 0
        Dim mFechaFinAcumula As Date
        Dim mFechaFechaIni As Date
        Dim mAnioActual As Date
        Dim mPeriodosTranscurridos As Double
        Dim mAnios As Integer = 0
        Dim vAgrega_Periodo_De_Mas As Integer = 0
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Dim SalarioMinimo15 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    ' A FechaIngreso equal to Nothing is the default date; in that case FechaAlta
                    ' serves as the start date. IIf evaluates both arguments before choosing.
                    Dim FechaIniAux As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                    ' A 29 February hire date becomes 28 February in a non-leap period year, so
                    ' the anniversary for that year still forms a valid date.
                    If mPERIODO.IsBisiesto = False And FechaIniAux.Day.ToString = "29" And FechaIniAux.Month.ToString = "2" Then
                        FechaIniAux = FechaIniAux.AddDays(-1)
                    End If
                    ' Anniversary in the fiscal year, built from its parts so it does not depend
                    ' on the culture.
                    mAnioActual = New Date(CInt(mPERIODO.Ejercicio.ToString.Trim), FechaIniAux.Month, FechaIniAux.Day)

                    ' Frecuencia_PrimaVac picks the window. "PA" uses the period's own dates and
                    ' always allows payment. "IM" and "FM" use the whole MesAcumula month and
                    ' allow payment only in that month's first or last period, respectively. Any
                    ' other value leaves the flag false, so nothing is paid.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        mFechaFechaIni = mPERIODO.FechaInicial
                        mFechaFinAcumula = mPERIODO.FechaFinal
                        vFlagFechaAniv = True
                    End If
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mFechaFechaIni = New Date(CInt(mPERIODO.Ejercicio.ToString.Trim), CInt(mPERIODO.MesAcumula), 1)
                        ' Dias_Mes is used as the last day of the month; a value beyond the
                        ' month's length makes New Date throw, which ends in the message box.
                        mFechaFinAcumula = New Date(CInt(mPERIODO.Ejercicio.ToString.Trim), CInt(mPERIODO.MesAcumula), CInt(mPERIODO.Dias_Mes))
                        If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then vFlagFechaAniv = True
                        If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then vFlagFechaAniv = True
                    End If

                    ' f_vaca is used as the premium's day count and f_pvaca as its percentage.
                    mPRIMA_ANIVERSARIO = mTRABAJADOR.f_vaca
                    mAnios = mTRABAJADOR.f_pvaca

                    ' Payment requires the hire date to fall before the window start and the
                    ' anniversary to fall inside the window, inclusive at both ends. For example,
                    ' a March hire day falls in a March monthly window. A hire date inside the
                    ' window itself, as in the first year, does not qualify.
                    If vFlagFechaAniv = True And FechaIniAux < mFechaFechaIni And mFechaFechaIni <= mAnioActual And mFechaFinAcumula >= mAnioActual Then
                        mPeriodosTranscurridos = DateDiff(DateInterval.Day, FechaIniAux, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                        'PROTEGE CONTRA DIAS MALOS
                        mPeriodosTranscurridos = Decimal.Truncate(mPeriodosTranscurridos)

                        'AÑOS CUMPLIDOS.
                        mPeriodosTranscurridos += 1
                        ' For example, 12 days at a SueldoDiario of 400 with f_pvaca 25 gives 12 ×
                        ' 400 × 0.25 = 1200, and Cap1 records the 12 days.
                        .Item("21").Total = mPRIMA_ANIVERSARIO * mTRABAJADOR.SueldoDiario * (mAnios / 100)
                        .Item("21").Cap1 = mPRIMA_ANIVERSARIO
                        ' For company key "009", Cap3 holds the yearly premium divided by 365, and
                        ' Total becomes that daily share times vAgrega_Periodo_De_Mas.
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            .Item("21").Cap3 = .Item("21").Total / 365
                            vAgrega_Periodo_De_Mas = DateDiff(DateInterval.Day, New Date(2014, 1, 16), mAnioActual) And mPERIODO.FechaFinal >= mAnioActual
                            .Item("21").Total = .Item("21").Cap3 * vAgrega_Periodo_De_Mas
                        End If

                        ' Same split as the proportional method: the yearly cap left after the
                        ' EX21 accumulation, clamped at zero, with 0.01 recorded as exempt when
                        ' nothing is left.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            Dim mCON21 As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                            Dim vSueldoMinDiferencia As Double = 0
                            If mPERIODO.IsAnioInicio = True Then
                                vSueldoMinDiferencia = SalarioMinimo15
                            Else
                                If SalarioMinimo15.ToString.Trim = mCON21.AcumuladoAnual.ToString.Trim Then
                                    vSueldoMinDiferencia = 0
                                Else
                                    vSueldoMinDiferencia = SalarioMinimo15 - mCON21.AcumuladoAnual
                                End If
                            End If
                            If vSueldoMinDiferencia < 0 Then vSueldoMinDiferencia = 0
                            If vSueldoMinDiferencia > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If vSueldoMinDiferencia > 0 Then
                                    .Item("EX21").Total = vSueldoMinDiferencia
                                    .Item("PGR1").Total += .Item("21").Total - vSueldoMinDiferencia
                                    .Item("21").Exento = vSueldoMinDiferencia
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' Reached only when the remainder is exactly zero, since
                                    ' negative values were clamped. Gravado here is the total
                                    ' minus 0.01, without the floor at zero used in the
                                    ' proportional method.
                                    If vSueldoMinDiferencia = 0 Then 'POR CASO EXTREMOS QUE SE VA TODO EL SM (DESCOMPONER DE ACUERDO A ACUMULADO Y DIFERENCIA).
                                        .Item("EX21").Total = 0.01
                                        .Item("21").Exento = 0.01
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        .Item("PGR1").Total += .Item("21").Gravado
                                    End If
                                End If
                            End If
                        Else
                            ' Without annual data the full cap applies. A total above the cap has
                            ' the cap exempt and the excess sent to PGR1; a total at or below it
                            ' is entirely exempt.
                            If .Item("21").Total > SalarioMinimo15 Then
                                .Item("EX21").Total = SalarioMinimo15
                                .Item("PGR1").Total += .Item("21").Total - SalarioMinimo15
                                .Item("21").Exento = SalarioMinimo15
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                    End If

                    ' Runs even when no anniversary falls in the window, adding whatever EX21
                    ' already holds to EXEN.
                    .Item("EXEN").Total += .Item("EX21").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured premium: recomputes the total only for a captured entry; otherwise Total keeps its
    ''' incoming value and is only split. Unlike the other variants, there is no 0.01 fallback.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim SalarioMinimo15 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0.0 Then
                        ' Cap2 is overwritten with f_pvaca, so any captured Cap2 is replaced. For
                        ' example, Cap1 of 10, a SueldoDiario of 400 and f_pvaca 25 give 1000.
                        ' When Cap1 is zero, Cap3 is the amount.
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mCON21 As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                    ' The remainder is plain subtraction, with no text comparison. When it is
                    ' zero, the else branch records zero as exempt and adds the whole total to
                    ' PGR1. Example: a cap of 3000 and an accumulation of 3200 clamp to 0, so a
                    ' total of 900 gives EX21 0 and PGR1 +900.
                    Dim SalMin As Double = SalarioMinimo15
                    If mPERIODO.IsAnioInicio = True Then
                        SalMin = SalarioMinimo15
                    Else
                        SalMin = SalarioMinimo15 - mCON21.AcumuladoAnual
                    End If
                    If SalMin < 0 Then SalMin = 0
                    If SalMin > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SalMin
                        .Item("PGR1").Total += .Item("21").Total - SalMin
                        .Item("21").Exento = SalMin
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else

                    ' Same flat-cap split as the proportional method when no annual collection is
                    ' passed.
                    If SalarioMinimo15 > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = SalarioMinimo15
                        If .Item("21").Total > SalarioMinimo15 Then .Item("PGR1").Total += .Item("21").Total - SalarioMinimo15
                        .Item("21").Exento = SalarioMinimo15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' Adds this concept's exemption to the running EXEN sum.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium of a previous year: a captured Cap1 becomes the total, which is wholly
    ''' taxable and added to PGR1. An uncaptured entry keeps its incoming Total and adds it to PGR1
    ''' again.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0.0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Productivity prize: the first non-zero of Cap1, Cap2 and Cap3 becomes the total; for
    ''' example, Cap1 of 0 and Cap2 of 500 give 500. With all three at zero, Total is left
    ''' unchanged. The whole amount is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("22").Cap1 <> 0.0 Then
                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0.0 Then
                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0.0 Then
                    .Item("22").Total = .Item("22").Cap3

                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0.0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like 21A: a captured Cap1 is the total, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0.0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "DEDUCCIONES(Funciones adicionales)"
    ''' <summary>
    ''' Overpayment discount: a captured Cap1 is stored negated, so 300 gives −300, and Gravado is
    ''' negative as well. The amount is not added to PGR1, unlike the perceptions.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                If .Item("24").Capturado = True Then
                    .Item("24").Total = (.Item("24").Cap1 * -1)
                End If

                .Item("24").Exento = 0.0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Incentive uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept 22, and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("25").Cap1 <> 0.0 Then
                    .Item("25").Total = .Item("25").Cap1

                ElseIf .Item("25").Cap2 <> 0.0 Then
                    .Item("25").Total = .Item("25").Cap2

                ElseIf .Item("25").Cap3 <> 0.0 Then
                    .Item("25").Total = .Item("25").Cap3

                End If

                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0.0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Rent help: a captured Cap1 is a monthly amount, prorated by the days worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim vDiasQuincena As Double
                Dim DiasMes As Integer

                ' DiasMes is the length of the month that holds the period's start date; only the
                ' default proration uses it.
                DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' Days counted are DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP and DIASS, so
                ' those day concepts must already hold their totals. For example, 15 − 1 gives 14
                ' days.
                vDiasQuincena = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                vDiasQuincena -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                If .Item("27").Capturado = True Then
                    ' With a Cap1 of 3000 and 14 days: key "008" divides by 30, giving 1400;
                    ' CategoriaFactor "C" divides by 15, giving 2800; otherwise a 31-day month
                    ' gives about 1354.84.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * vDiasQuincena
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = .Item("27").Cap1 / 15 * vDiasQuincena
                        Else
                            'ES NUEVO
                            .Item("27").Total = .Item("27").Cap1 / DiasMes * vDiasQuincena
                            'ES NUEVO
                        End If
                    End If
                End If

                ' An uncaptured entry still adds its incoming Total to PGR1.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0.0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Gasoline help: a captured Cap1 is the total, fully taxable and added to PGR1. An uncaptured
    ''' entry keeps its incoming Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0.0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Resetting first makes an uncaptured transport help contribute zero to PGR1
                ' rather than a leftover total.
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0.0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

#End Region


End Class
