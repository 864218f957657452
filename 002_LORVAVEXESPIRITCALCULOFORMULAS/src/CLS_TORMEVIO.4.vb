' Computes the pay lines for Sunday premium, vacations, proportional vacation days, vacation
' premium, previous-year vacation premium, productivity award, 10 May bonus and an overpayment
' discount for one worker in one period. Each method reads the worker, the period and global
' parameters, then writes Total, Exento, Gravado and Cap fields back into the shared concept
' collection keyed by codes such as "19", "EX21", "PGR1" and "EXEN". The methods talk only through
' that collection: p_20A sets concept 21 as captured with a day count that p_21 later prices, and
' the prima vacacional variants read "20" and "20A" totals that earlier steps must already have
' filled. Several methods add onto running totals ("PGR1", "EXEN") with +=, so those must be reset
' before a run and each method called once per worker. Any exception is shown in a message box and
' swallowed, leaving the collection partly updated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.CONTROLES
Imports LORVAVEX.CORE
Imports LORVAVEX.DATOS

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Cap2 wins over Cap1 when both are set, and only the Cap1 path applies the exclusion lists
    ''' and the Sunday-rest check; the declared Function has no return type and the results live
    ''' only in mCONCEPTOS.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        ' A concept marked Capturado but with both Cap1 and Cap2 at zero passes
                        ' this test yet matches neither inner branch, so nothing is recomputed.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                            ' Cap2 is treated as a count of Sundays that skips the worker-type,
                            ' department, position and rest-day exclusions below.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ' The daily exempt base is the UMA when the concept is flagged
                                ' Exento_UMA, otherwise the minimum wage; the cap below is that
                                ' base times the number of Sundays.
                                Dim SMGP As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Example: 2 Sundays, SueldoDiario 1000, PrimaDominical 0.25 gives
                                ' Total 500; with a daily base of 100 the cap is 200, so Exento
                                ' 200, EX19 200 and Gravado 300. A Total at or below the cap is
                                ' wholly exempt.
                                If .Item("19").Total > SMGP * .Item("19").Cap2 Then
                                    .Item("EX19").Total = SMGP * .Item("19").Cap2
                                    .Item("19").Exento = SMGP * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ' Cap1 is the count of Sundays to pay, but only after the worker
                            ' passes each exclusion below.
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' The parameter lists are comma-separated codes; wrapping the code
                                ' in commas makes only a whole entry match, so a list must also
                                ' begin and end with a comma for its first and last codes to be
                                ' found. On a match Capturado is cleared and the method exits with
                                ' Total, Exento and EX19 left as they were.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' A worker whose rest day is Sunday in either rest slot gets no
                                ' premium on the Cap1 path.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Same formula and exempt split as the Cap2 branch, with Cap1 as
                                ' the Sunday count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim SMGP As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > SMGP * .Item("19").Cap1 Then
                                    .Item("EX19").Total = SMGP * .Item("19").Cap1
                                    .Item("19").Exento = SMGP * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The error is reported and swallowed, so the caller carries on with whatever concept
            ' 19 and EX19 held at the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay is fully taxable and is added to the PGR1 running total on every call, even
    ''' when no branch below set a new Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Dim Sql As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' When captured, Cap1 is a day count priced at the daily wage and copied to
                    ' DVAC.Cap1; with Cap1 at zero, Cap2 is taken as a ready amount.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' When not captured, the day count comes from DVAC.Total and is written
                        ' back into Cap1 so later prima vacacional steps can read it; a DVAC total
                        ' of zero leaves concept 20 untouched.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' += means PGR1 must be reset before the run, or a second call would count
                    ' vacation pay twice.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices the vacation days accrued during the payroll period and primes concept 21 so p_21
    ''' takes its captured path; it must therefore run before p_21_PRIMA_VACACIONAL_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        Dim j As Integer
        Dim valor As Double
        Dim Dias As Double
        Dim rows As System.Data.DataRow()
        Dim Dias_Mes As Integer
        Dim Extra As Integer

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The month length is taken from the month containing the period start
                        ' date.
                        Dias_Mes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Extra = 0
                        ' One extra day is added only in a 31-day month, for a period whose
                        ' category starts with "Q", at the month-end period, for a worker type
                        ' starting with "C", and only when PagoConfianza is on.
                        If Dias_Mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                            If gPARAMS02.PagoConfianza Then
                                Extra = 1
                            End If
                        End If

                        ' Completed years of service at the period end plus one. Joining on the
                        ' last day of one year with a period ending early the next gives 0 + 1 = 1.
                        Dim Aniversario As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        ' The integration-factor table is filtered by worker type and the
                        ' service-year number; single quotes in the type are doubled so the filter
                        ' expression stays well-formed.
                        rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Aniversario & "'")
                        i = 0
                        valor = 0
                        Dias = 0
                        ' With no matching row Dias stays 0, so concept 20A gets a zero total and
                        ' concept 21 is still marked captured with Cap1 of 0.
                        If rows.Length > 0 Then
                            i = CInt(rows(0).Item("dias_vacaciones"))
                            valor = rows(0).Item("porcentaje_prima")
                            Dias = i / 365
                        End If
                        ' This forces concept 21 into its captured branch with Cap1 set to the
                        ' proportional vacation days of the period.
                        mCONCEPTOS.Item("21").Cap1 = Dias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + Extra)
                        mCONCEPTOS.Item("21").Capturado = True
                        ' Cap1 of 20A keeps the daily accrual rate, not the period's day count.
                        ' Example: 12 vacation days a year gives 12 / 365, about 0.0329 per day.
                        mCONCEPTOS.Item("20A").Cap1 = Dias
                        ' Continuing the example, 15 payroll days plus 0 pending plus 1 extra
                        ' gives about 0.526 days, which at SueldoDiario 500 is about 263.
                        mCONCEPTOS.Item("20A").Total = Dias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + Extra) * mTRABAJADOR.SueldoDiario
                        ' The proportional vacation amount is set fully taxable and, unlike
                        ' concept 20, is not added to PGR1 here.
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices the vacation premium itself when concept 21 is captured, otherwise hands off to the
    ''' variant chosen by TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' The exempt limit is fifteen days of UMA or of minimum wage; with a daily
                        ' base of 100 it is 1500.
                        Dim SMGP As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' This captured path splits exempt and taxable against the limit alone,
                        ' does not consult annual accumulations and does not add EX21 into EXEN,
                        ' unlike the variants below.
                        If mCONCEPTOS.Item("21").Capturado Then

                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If

                            mCONCEPTOS.Item("EX21").Total = 0
                            ' Example with limit 1500: a Total of 2000 gives EX21 and Exento 1500
                            ' and Gravado 500; a Total of 1000 is wholly exempt. A zero Total
                            ' leaves Exento and Gravado unchanged.
                            If mCONCEPTOS.Item("21").Total <> 0 Then
                                If SMGP > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - SMGP)
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = SMGP
                                    mCONCEPTOS.Item("21").Exento = SMGP
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                        Else
                            ' Only "P", "A" and "C" select a variant; any other value leaves
                            ' concept 21 and EX21 as they are.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the premium as a percentage of the vacation pay in concepts 20 and 20A, then splits
    ''' exempt and taxable against what remains of the fifteen-day annual limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Dim Sql As String
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim SMGP As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If mCONCEPTOS.Item("21").Capturado Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                ' Cap3 is read as a percentage applied to the combined vacation
                                ' amounts of concepts 20 and 20A.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                        Else

                            ' Example: concept 20 at 3000 and 20A at 263 with f_pvaca 25 gives
                            ' 815.75; Cap1 records the combined days so the premium shows its day
                            ' base.
                            mCONCEPTOS.Item("21").Total = ((mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                            mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1

                        End If
                        Dim ValorExento As Double
                        ' With annual concepts available the limit is shared across the year
                        ' through the EX21 annual accumulation; without them each period gets the
                        ' whole limit.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES("EX21")
                                ' In the first period of the year the full limit is available;
                                ' later periods get the limit minus what EX21 has already
                                ' accumulated this year.
                                If mPERIODO.IsAnioInicio Then
                                    ValorExento = SMGP
                                Else
                                    ' The values are compared through their text forms; when they
                                    ' match, nothing of the limit is left.
                                    If SMGP.ToString = .AcumuladoAnual.ToString Then
                                        ValorExento = 0
                                    Else
                                        ValorExento = SMGP - .AcumuladoAnual
                                    End If
                                End If

                                ' The remainder is floored at zero, so an accumulation above the
                                ' limit never produces a negative exemption.
                                If ValorExento < 0 Then ValorExento = 0

                                ' Exempt is the smaller of the remaining limit and the premium.
                                ' Example: limit 1500, accumulated 1200, remainder 300; a premium
                                ' of 815.75 gives Exento 300 and Gravado 515.75.
                                If ValorExento > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                ElseIf ValorExento > 0 Then
                                    mCONCEPTOS("EX21").Total = ValorExento
                                    mCONCEPTOS("21").Exento = ValorExento
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS("EX21").Total = 0
                                    mCONCEPTOS("21").Exento = 0
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End With
                        Else
                            ' Without annual data the period is split against the whole
                            ' fifteen-day limit, as in p_21_PRIMA_VACACIONAL_.
                            If SMGP > mCONCEPTOS("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS("21").Total
                                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - SMGP)
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = SMGP
                                mCONCEPTOS.Item("21").Exento = SMGP
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        ' The period's exempt premium is added to the EXEN running total, which
                        ' must be reset before the run for this to count it once.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the premium only in the period that contains the worker's hiring anniversary, pricing
    ''' f_vaca days at f_pvaca percent of the daily wage.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Dim Extra As Integer = 0
        Dim numero As Integer = 0
        Dim dias As Double
        Dim dias_exento As Integer = 0
        Dim rows As System.Data.DataRow()
        Dim fechaIngreso As Date
        Dim Mes As Date
        Dim PeriodoInicial As Date
        Dim PeriodoFinal As Date
        Dim Aniversario As Boolean = False
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Company "003" with category factor "S" uses the proportional method
                        ' instead, and returns before the anniversary logic.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Function
                        End If
                        Dim SMGP As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' A FechaIngreso equal to Date.MinValue is taken as unset, and FechaAlta
                        ' is used instead.
                        fechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' A Feb 29 hire date moves to Feb 28 in a non-leap period so that the
                        ' anniversary built next is a valid date.
                        If mPERIODO.IsBisiesto = False And fechaIngreso.Day.ToString = "29" And fechaIngreso.Month.ToString = "2" Then
                            fechaIngreso = fechaIngreso.AddDays(-1)
                        End If

                        ' Mes is this year's anniversary, built from its parts so the current
                        ' culture plays no part.
                        Mes = New Date(mPERIODO.Ejercicio, fechaIngreso.Month, fechaIngreso.Day)
                        ' "PA" tests the anniversary against the payroll period's own dates and
                        ' always allows payment.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            PeriodoInicial = mPERIODO.FechaInicial
                            PeriodoFinal = mPERIODO.FechaFinal
                            Aniversario = True
                        End If
                        ' "IM" and "FM" test against the whole accumulation month but allow
                        ' payment only in its first ("IM") or last ("FM") period; any other
                        ' frequency code leaves Aniversario False, so no premium is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            PeriodoInicial = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                            ' Dias_Mes must be the length of MesAcumula, or New Date raises for a
                            ' day past the month's end.
                            PeriodoFinal = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                Aniversario = True
                            End If
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                Aniversario = True
                            End If

                        End If

                        ' f_vaca supplies the vacation-day count and f_pvaca the premium
                        ' percentage used below.
                        numero = mTRABAJADOR.f_vaca
                        dias_exento = mTRABAJADOR.f_pvaca

                        'Agregar condicion que verifique si el Q actual corresponde al aniversario del trabajador
                        If Aniversario And fechaIngreso < PeriodoInicial And PeriodoInicial <= Mes And PeriodoFinal >= Mes Then
                            dias = DateDiff(DateInterval.Day, fechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            dias = Decimal.Truncate(CType(dias, Decimal))

                            ' Se aumenta en 1, ya que para determnar los dias que se le van aumentando, si es de ingreso en 2010, para el 2011, ya debe considerar 1 dia mas.
                            dias += 1

                            ' Example: 12 days at SueldoDiario 500 and 25 percent gives 1500; Cap1
                            ' records the 12 days.
                            mCONCEPTOS.Item("21").Total = numero * mTRABAJADOR.SueldoDiario * (dias_exento / 100)
                            mCONCEPTOS.Item("21").Cap1 = numero

                            ' The exempt split follows the same annual-remainder rules as the
                            ' proportional method.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim ValorExento As Double
                                With mCONCEPTOSANUALES("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        ValorExento = SMGP
                                    Else
                                        If SMGP.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                            ValorExento = 0
                                        Else
                                            ValorExento = SMGP - .AcumuladoAnual
                                        End If
                                    End If

                                    If ValorExento < 0 Then ValorExento = 0

                                    If ValorExento > mCONCEPTOS("21").Total Then
                                        mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    ElseIf ValorExento > 0 Then
                                        mCONCEPTOS("EX21").Total = ValorExento
                                        mCONCEPTOS("21").Exento = ValorExento
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    ElseIf ValorExento = 0 Then
                                        mCONCEPTOS("EX21").Total = 0
                                        mCONCEPTOS("21").Exento = 0
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    End If
                                End With
                            Else
                                ' Without annual data, any premium at or above the limit has its
                                ' excess over the limit added to PGR1.
                                If SMGP > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = SMGP
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS("21").Total - SMGP)
                                    mCONCEPTOS("21").Exento = SMGP
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End If
                        End If

                        ' This runs even when no premium was paid, so EXEN then receives whatever
                        ' EX21 already held.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses captured data only: Cap1 days at f_pvaca percent, or Cap3 as a ready amount, then
    ''' applies the annual exempt limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Dim Ejerc_Acumulado As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim SMGP As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If mCONCEPTOS.Item("21").Capturado Then

                            ' Cap2 is overwritten with the worker's f_pvaca percentage, so a Cap2
                            ' entered by hand is never used here.
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                            Else
                                ' With Cap1 at zero, Cap3 is taken as the premium amount directly.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                            End If

                        End If

                        ' When concept 21 is not captured its Total is not recomputed, yet the
                        ' exempt split below still runs on whatever Total it holds.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    Ejerc_Acumulado = SMGP
                                Else
                                    ' Here the remainder is limit minus the annual EX21
                                    ' accumulation with no text comparison, so equal values give
                                    ' zero through the subtraction.
                                    Ejerc_Acumulado = SMGP - .AcumuladoAnual
                                End If

                                ' Floored at zero so an over-used limit yields no exemption.
                                If Ejerc_Acumulado < 0 Then Ejerc_Acumulado = 0

                                ' Exempt is the smaller of the remaining limit and the premium, as
                                ' in the proportional method.
                                If Ejerc_Acumulado > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                ElseIf Ejerc_Acumulado > 0 Then
                                    mCONCEPTOS("EX21").Total = Ejerc_Acumulado
                                    mCONCEPTOS("21").Exento = Ejerc_Acumulado
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS("EX21").Total = 0
                                    mCONCEPTOS("21").Exento = 0
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End With
                        Else
                            If SMGP > mCONCEPTOS("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS("21").Total
                                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - SMGP)
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = SMGP
                                mCONCEPTOS.Item("21").Exento = SMGP
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        ' The EX21 value is added onto EXEN, as in the other variants.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Previous-year vacation premium is taken from Cap1 as a ready amount when captured and is
    ''' wholly taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then

                    .Item("21A").Total = .Item("21A").Cap1

                End If

                ' Added to PGR1 even when not captured, so any Total left from before is counted
                ' again.
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The award ignores Capturado: the first non-zero of Cap1, Cap2 and Cap3 becomes the Total,
    ''' and when all are zero the earlier Total stays.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' The award is fully taxable and added to PGR1.
                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The 10 May bonus copies Cap1 as its amount when captured and is treated as wholly taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then

                    .Item("23").Total = .Item("23").Cap1

                End If
                ' Added to PGR1 on every call, captured or not.
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The overpayment discount is stored as a negative amount and, unlike the earnings above, is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As MOD_CALCULO.CLS_PERIODO, ByVal mCONCEPTOS As MOD_CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then

                    ' Cap1 is entered as a positive amount and negated, so 250 captured gives a
                    ' Total of -250.
                    .Item("24").Total = .Item("24").Cap1 * (-1)

                End If

                ' With Exento at zero, Gravado equals the negative Total.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
End Class
