' Computes a set of pay concepts for one worker and period by reading capture fields (Capturado,
' Cap1–Cap3) from the concepts collection and writing Total, Exento and Gravado back into the same
' collection, keyed by codes such as "19", "20" and "21". Amounts usually come from days times
' mTRABAJADOR.SueldoDiario or from a captured amount. The exempt part is capped at a number of
' days of gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, chosen by each concept's Exento_UMA
' flag. Companion entries ("EX19", "EX21", "EX30", "EX31") hold the exempt amount, while "PGR1",
' "PGR2" and "EXEN" are added to rather than assigned. p_21_PRIMA_VACACIONAL_ hands uncaptured
' cases to one of three variants, and the proportional variant reads the "20" and "20A" totals, so
' those must be computed before it.
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO


    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' With Cap1 and Cap2 both zero and nothing captured, no branch runs and every "19"
                ' value keeps what it held. Cap2 is checked before Cap1, so a nonzero Cap2 wins
                ' and skips the exclusion and rest-day checks below.
                If CDbl(.Item("19").Cap1) = 0 And CDbl(.Item("19").Cap2) = 0 And .Item("19").Capturado = False Then
                ElseIf CDbl(.Item("19").Cap2) <> 0 Then
                    ' Cap2 is a count multiplied by the daily wage and the
                    ' gPARAMS02.PrimaDominical factor, e.g. 2 × 400 × 0.25 = 200.
                    .Item("19").Total = CDbl(.Item("19").Cap2) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    ' Exempt amount per unit of Cap2: one day of UMA or of minimum wage, depending
                    ' on the concept's Exento_UMA flag.
                    Dim EXENTO As Double = CDbl(IIf(mCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Exempt is capped at EXENTO times the count: with EXENTO 100 and Cap2 2 the
                    ' cap is 200, so a Total of 200 is fully exempt and a Total of 300 splits 200
                    ' exempt and 100 taxable.
                    If .Item("19").Total > EXENTO * CDbl(.Item("19").Cap2) Then
                        .Item("EX19").Total = EXENTO * CDbl(.Item("19").Cap2)
                        .Item("19").Exento = EXENTO * CDbl(.Item("19").Cap2)
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If

                ElseIf CDbl(mCONCEPTOS.Item("19").Cap1) <> 0 Then
                    ' Each exclusion list is matched as ",value,", so the parameter string must
                    ' start and end with a comma. ",A,B," matches worker type "A", but "A,B" does
                    ' not. A match clears Capturado and leaves the function before any amount is
                    ' written.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then .Item("19").Capturado = False : Exit Function

                    ' A worker whose first or second rest day is "DOMINGO" gets no amount and has
                    ' Capturado cleared.
                    If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula as the Cap2 branch, using Cap1 as the count.
                    .Item("19").Total = CDbl(.Item("19").Cap1) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim EXENTO As Double = CDbl(IIf(mCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Same cap rule as the Cap2 branch, scaled by Cap1.
                    If .Item("19").Total > EXENTO * CDbl(.Item("19").Cap1) Then
                        .Item("EX19").Total = EXENTO * CDbl(.Item("19").Cap1)
                        .Item("19").Exento = EXENTO * CDbl(.Item("19").Cap1)
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
            End With

        Catch exc As Exception
            ' Errors are shown and swallowed, and anything already written to the collection
            ' stays. No value is returned, so callers rely only on the changes made to mCONCEPTOS.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & exc.Message)
        End Try
    End Function
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is a day count paid at the daily wage and is copied to
                ' "DVAC" Cap1. A zero Cap1 makes Cap2 a direct amount.
                If mCONCEPTOS.Item("20").Capturado = True Then
                    If CDbl(mCONCEPTOS.Item("20").Cap1) <> 0 Then
                        mCONCEPTOS.Item("20").Total = CDbl(mCONCEPTOS.Item("20").Cap1) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1
                    Else
                        mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                    End If
                Else
                    ' When not captured, the "DVAC" Total is used as the day count and stored back
                    ' in Cap1. If it is zero or negative, the "20" Total keeps whatever value it
                    ' already had.
                    If mCONCEPTOS.Item("DVAC").Total > 0 Then
                        mCONCEPTOS.Item("20").Total = mTRABAJADOR.SueldoDiario * CDbl(mCONCEPTOS.Item("DVAC").Total)
                        mCONCEPTOS.Item("20").Cap1 = mCONCEPTOS.Item("DVAC").Total
                    End If
                End If
                ' The whole amount is taxable, whichever branch set the Total.
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_20_VACACIONES_: " & exc.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim EXENTO_TEMP As Double

                ' Exempt cap of 15 days, e.g. 15 × 100 = 1500 when the chosen daily value is 100.
                EXENTO_TEMP = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                ' The captured path is handled here directly: Cap1 days × daily wage × the
                ' worker's f_pvaca percentage, or else Cap2 as an amount, or else zero. This path
                ' uses neither the annual accumulation nor "EXEN".
                If .Item("21").Capturado = True Then
                    If CDbl(.Item("21").Cap1) <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap1) * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf CDbl(.Item("21").Cap2) <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap2)
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    ' A zero Total leaves "EX21" at zero and leaves the "21" Exento and Gravado
                    ' untouched.
                    If CDbl(.Item("21").Total) <> 0 Then
                        ' The exempt part is the smaller of the Total and the 15-day cap. A Total
                        ' of 2000 against a cap of 1500 gives 1500 exempt and 500 taxable.
                        If CDbl(EXENTO_TEMP) > CDbl(.Item("21").Total) Then
                            .Item("EX21").Total = CDbl(.Item("21").Total)
                            .Item("21").Exento = CDbl(.Item("21").Total)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = CDbl(EXENTO_TEMP)
                            .Item("21").Exento = CDbl(EXENTO_TEMP)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Uncaptured amounts are chosen by gPARAMS02.TipoPrimaVacacional: "P"
                    ' proportional, "A" anniversary, "C" captured. Any other value leaves concept
                    ' "21" unchanged.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reached from the dispatcher only when "21" is not captured, but it still handles a captured
    ''' "21" itself, so it can also be called directly.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mACUMULADO As CLS_CONCEPTO
                Dim mEXENTO_TEMP As Double

                Dim EXENTO_TEMP As Double

                EXENTO_TEMP = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                If .Item("21").Capturado = True Then
                    If CDbl(.Item("21").Cap1) <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap1) * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf CDbl(.Item("21").Cap2) <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap2)
                    ElseIf CDbl(.Item("21").Cap3) <> 0 Then
                        'Calculo por formula Cap3
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' The worker's f_pvaca percentage is applied to the "20" and "20A" totals, and
                    ' their day counts are summed into Cap1, so both concepts must already be
                    ' calculated.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With annual data, the 15-day cap is reduced by what the annual "EX21" entry has
                ' already exempted this year. The full cap applies only in a period that starts
                ' the year.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    mACUMULADO = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        mEXENTO_TEMP = EXENTO_TEMP
                    Else
                        ' Matching text forms mean the yearly cap is used up. Otherwise the
                        ' difference is taken: a cap of 1500 with 600 accumulated leaves 900.
                        If EXENTO_TEMP.ToString() = mACUMULADO.AcumuladoAnual.ToString() Then
                            mEXENTO_TEMP = 0
                        Else
                            mEXENTO_TEMP = EXENTO_TEMP - mACUMULADO.AcumuladoAnual
                        End If
                    End If

                    ' Any accumulation above the cap clamps the remaining exemption to zero, so
                    ' exactly one of the three branches below applies.
                    If mEXENTO_TEMP < 0 Then mEXENTO_TEMP = 0
                    If mEXENTO_TEMP > .Item("21").Total Then
                        .Item("EX21").Total = CDbl(.Item("21").Total)
                        .Item("21").Exento = CDbl(.Item("21").Total)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mEXENTO_TEMP > 0 Then
                        .Item("EX21").Total = mEXENTO_TEMP
                        .Item("PGR1").Total += CDbl(.Item("21").Total - mEXENTO_TEMP)
                        .Item("21").Exento = mEXENTO_TEMP
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the full cap is used. Because "EX21" was just set to the
                    ' Total, the "PGR1" addition below is zero. A negative Total falls to the Else
                    ' branch, where Exento becomes the cap.
                    If CDbl(EXENTO_TEMP) > CDbl(.Item("21").Total) And CDbl(.Item("21").Total) >= 0 Then
                        .Item("EX21").Total = CDbl(.Item("21").Total)
                        .Item("PGR1").Total += CDbl(.Item("21").Total - .Item("EX21").Total)
                        .Item("21").Exento = CDbl(.Item("21").Total)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = CDbl(EXENTO_TEMP)
                        .Item("21").Exento = CDbl(EXENTO_TEMP)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Adds rather than assigns, so "EXEN" collects this exempt amount on top of
                ' whatever it already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & exc.Message)
        End Try
    End Function


    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mACUMULADO As CLS_CONCEPTO
                Dim mEXENTO_TEMP As Double
                Dim mANIO As Double

                Dim EXENTO_TEMP As Double

                Dim DIAS As Integer = 0
                Dim PORCENTAJE As Integer = 0
                Dim REG As DataRow()

                EXENTO_TEMP = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                ' A default (Nothing) FechaIngreso makes FechaAlta the start date for seniority.
                Dim mFECHAINGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' In a non-leap exercise a February 29 start moves to February 28, so the
                ' anniversary string below forms a real date. The shifted date is also used for
                ' seniority and the range check.
                If Not mPERIODO.IsBisiesto And mFECHAINGRESO.Day.ToString() = "29" And mFECHAINGRESO.Month.ToString() = "2" Then
                    mFECHAINGRESO = mFECHAINGRESO.AddDays(-1)
                End If

                ' Anniversary in the period's exercise, built as day/month/year text and later
                ' turned into a Date by CDate.
                Dim pFECHA_ANIVERSARIO As String = mFECHAINGRESO.Day.ToString() & "/" & mFECHAINGRESO.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString().Trim()

                Dim pRANGO_FECHA_INI, pRANGO_FECHA_FIN As Date
                Dim pIsEnRango As Boolean = False

                ' "PA" uses the period's own dates and always counts as in range.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    pRANGO_FECHA_INI = mPERIODO.FechaInicial
                    pRANGO_FECHA_FIN = mPERIODO.FechaFinal
                    pIsEnRango = True
                End If

                ' "IM" and "FM" use the whole calendar month of MesAcumula. They count as in range
                ' only in the first period of that month ("IM") or the last ("FM").
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    pRANGO_FECHA_INI = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    pRANGO_FECHA_FIN = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then pIsEnRango = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then pIsEnRango = True
                End If

                ' The premium is paid only when the anniversary falls inside the range and the
                ' start date is before the range begins. Otherwise every "21" value stays as it
                ' was, yet "EXEN" below still adds the current "EX21" Total.
                If pIsEnRango = True And mFECHAINGRESO < pRANGO_FECHA_INI And pRANGO_FECHA_INI <= CDate(pFECHA_ANIVERSARIO) And pRANGO_FECHA_FIN >= CDate(pFECHA_ANIVERSARIO) Then
                    ' Seniority is the days from the start date to two months before the period
                    ' start, divided by 365, truncated, plus one. A start of 15/3/2018 and a
                    ' period from 1/3/2024 give 2118 days, then 5.80, then 5, then 6.
                    mANIO = DateDiff(DateInterval.Day, mFECHAINGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                    mANIO = Decimal.Truncate(mANIO)
                    mANIO += 1

                    ' The days and percentage are looked up by worker type and seniority. With no
                    ' matching row both stay zero, so the Total becomes zero.
                    REG = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANIO & "'")
                    If (REG.Length > 0) Then
                        DIAS = REG(0).Item("dias_vacaciones")
                        PORCENTAJE = REG(0).Item("porcentaje_prima")
                    End If

                    ' Days × daily wage × percentage, e.g. 12 × 400 × 25 / 100 = 1200. The days
                    ' are stored in Cap1.
                    .Item("21").Total = DIAS * mTRABAJADOR.SueldoDiario * (PORCENTAJE / 100)
                    .Item("21").Cap1 = DIAS

                    ' The annual cap logic matches the proportional variant, except that the
                    ' partial-exemption branch here adds nothing to "PGR1".
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mACUMULADO = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            mEXENTO_TEMP = EXENTO_TEMP
                        Else
                            If EXENTO_TEMP.ToString().Trim() = mACUMULADO.AcumuladoAnual.ToString().Trim() Then
                                mEXENTO_TEMP = 0
                            Else
                                mEXENTO_TEMP = EXENTO_TEMP - mACUMULADO.AcumuladoAnual
                            End If
                        End If

                        ' After clamping, the value is zero or positive, so one of the three
                        ' branches always runs.
                        If mEXENTO_TEMP < 0 Then mEXENTO_TEMP = 0
                        If mEXENTO_TEMP > .Item("21").Total Then
                            .Item("EX21").Total = CDbl(.Item("21").Total)
                            .Item("21").Exento = CDbl(.Item("21").Total)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENTO_TEMP > 0 Then
                            .Item("EX21").Total = mEXENTO_TEMP
                            .Item("21").Exento = mEXENTO_TEMP
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENTO_TEMP = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, the "PGR1" addition is zero because "EX21" equals
                        ' the Total. Negative totals take the Else branch, which sets Exento to
                        ' the full 15-day cap.
                        If CDbl(EXENTO_TEMP) > CDbl(.Item("21").Total) And CDbl(.Item("21").Total) >= 0 Then
                            .Item("EX21").Total = CDbl(.Item("21").Total)
                            .Item("PGR1").Total += CDbl(.Item("21").Total - .Item("EX21").Total)
                            .Item("21").Exento = CDbl(.Item("21").Total)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = CDbl(EXENTO_TEMP)
                            .Item("21").Exento = CDbl(EXENTO_TEMP)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the captured figures whenever "21" is flagged captured or Cap3 is nonzero. Otherwise
    ''' the existing Total is kept and only the exempt split is recalculated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mACUMULADO As CLS_CONCEPTO
                Dim EXENTO_TEMP As Double

                EXENTO_TEMP = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                If .Item("21").Capturado = True Or CDbl(.Item("21").Cap3) <> 0 Then
                    ' Cap1 (days) and Cap2 (percentage) must both be nonzero for the formula, e.g.
                    ' 10 × 400 × 25 / 100 = 1000. Otherwise Cap3 is taken as the amount.
                    If CDbl(.Item("21").Cap1) <> 0 AndAlso CDbl(.Item("21").Cap2) <> 0 Then
                        .Item("21").Total = CDbl(.Item("21").Cap1) * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = CDbl(.Item("21").Cap3)
                    End If
                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mEXENTO_TEMP As Double
                    mACUMULADO = mCONCEPTOSANUALES.Item("EX21")
                    ' Remaining yearly exemption is the cap minus the annual "EX21" accumulation,
                    ' clamped at zero. Unlike the other variants, there is no text comparison
                    ' here.
                    If mPERIODO.IsAnioInicio Then
                        mEXENTO_TEMP = EXENTO_TEMP
                    Else
                        mEXENTO_TEMP = EXENTO_TEMP - mACUMULADO.AcumuladoAnual
                    End If
                    If mEXENTO_TEMP < 0 Then mEXENTO_TEMP = 0
                    ' When the remaining exemption does not exceed the Total, all of it is used
                    ' and the rest is taxable. A remaining 0 gives an Exento of 0.
                    If mEXENTO_TEMP > .Item("21").Total Then
                        .Item("EX21").Total = CDbl(.Item("21").Total)
                        .Item("21").Exento = CDbl(.Item("21").Total)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = CDbl(mEXENTO_TEMP)
                        .Item("21").Exento = CDbl(mEXENTO_TEMP)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Here the Total must be strictly positive to be fully exempt. A zero Total
                    ' falls to the Else branch, which sets Exento to the full cap.
                    If CDbl(EXENTO_TEMP) > CDbl(.Item("21").Total) And CDbl(.Item("21").Total) > 0 Then
                        .Item("EX21").Total = CDbl(.Item("21").Total)
                        .Item("21").Exento = CDbl(.Item("21").Total)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = CDbl(EXENTO_TEMP)
                        .Item("21").Exento = CDbl(EXENTO_TEMP)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' "EXEN" is incremented by this call's exempt amount.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & exc.Message)
        End Try
    End Function


    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is taken as the amount. An uncaptured concept keeps its existing
                ' Total.
                If .Item("22").Capturado = True Then
                    .Item("22").Total = CDbl(.Item("22").Cap1)
                End If
                ' No exemption: the whole Total is taxable.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & exc.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is the amount. Otherwise the Total stays as found, and all of it
                ' is taxable.
                If .Item("29").Capturado = True Then
                    .Item("29").Total = CDbl(.Item("29").Cap1)
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this calculation. mANUALES must not be Nothing:
    ''' it is read without a check, and the resulting exception would be caught and shown.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            ' Captured: Cap1 days at the daily wage, or else Cap2 as an amount, or else zero.
            ' Uncaptured: Cap1 days at the daily wage.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If CDbl(mCONCEPTOS.Item("30").Cap1) <> 0 Then
                    mCONCEPTOS.Item("30").Total = CDbl(mCONCEPTOS.Item("30").Cap1) * mTRABAJADOR.SueldoDiario
                ElseIf CDbl(mCONCEPTOS.Item("30").Cap2) <> 0 Then
                    mCONCEPTOS.Item("30").Total = CDbl(mCONCEPTOS.Item("30").Cap2)
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                'Condicion a aplicar
                mCONCEPTOS.Item("30").Total = CDbl(mCONCEPTOS.Item("30").Cap1) * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt cap is 30 days of UMA or minimum wage, less what annual "EX30" has
            ' already exempted. Matching text forms give zero, and any negative result is clamped
            ' to zero.
            Dim mEXENTO_TEMP As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            If CStr(mEXENTO_TEMP) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO_TEMP = 0
            Else
                mEXENTO_TEMP -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            mEXENTO_TEMP = CDbl(IIf(mEXENTO_TEMP <= 0, 0, mEXENTO_TEMP))

            ' With a cap of 3000, 1000 accumulated and a Total of 15 × 400 = 6000, "EX30" gets
            ' 2000 and "PGR2" grows by 4000.
            If mCONCEPTOS.Item("30").Total > mEXENTO_TEMP Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO_TEMP
                mCONCEPTOS.Item("PGR2").Total += CDbl(mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO_TEMP
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' A fully exempt Total adds zero to "PGR2", because "EX30" equals the Total.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += CDbl(mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & exc.Message)
        End Try
    End Function


    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EXENTO_TEMP As Double

            With mCONCEPTOS
                ' Captured amounts are the first nonzero of Cap1, Cap2 and Cap3, or zero. An
                ' uncaptured concept keeps its existing Total.
                If .Item("31").Capturado = True Then
                    If CDbl(.Item("31").Cap1) <> 0 Then
                        .Item("31").Total = CDbl(.Item("31").Cap1)
                    ElseIf CDbl(.Item("31").Cap2) <> 0 Then
                        .Item("31").Total = CDbl(.Item("31").Cap2)
                    ElseIf CDbl(.Item("31").Cap3) <> 0 Then
                        .Item("31").Total = CDbl(.Item("31").Cap3)
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                ' Cap of 15 days of UMA or minimum wage per call, with no annual accumulation. The
                ' excess over the cap is added to "PGR2", e.g. a 2000 Total with a 1500 cap adds
                ' 500.
                EXENTO_TEMP = CDbl(IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                If .Item("31").Total > EXENTO_TEMP Then
                    .Item("EX31").Total = EXENTO_TEMP
                    .Item("PGR2").Total += CDbl(.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = EXENTO_TEMP
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += CDbl(.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch exc As Exception
            ' The exception is shown and not rethrown, so values written before the failure remain
            ' in mCONCEPTOS.
            MessageBox.Show("p_31_PTU_PAGO_ : " & exc.Message)
        End Try
    End Function
End Class
