Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay for "20": a captured nonzero Cap1 is a day count priced at SueldoDiario, a
    ''' captured zero Cap1 takes Cap2 as the amount, and an uncaptured entry prices the day total of
    ''' "DVAC" when it is positive; otherwise Total keeps the value it already had.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then ' se captura el número de días
                            ' Example: Cap1 = 6 and SueldoDiario = 500 give Total 3000, and
                            ' "DVAC".Cap1 is set to 6 as well.
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Cap1 records the priced day count, so both paths leave the days used
                            ' in "20".Cap1.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' PGR1 is accumulated with +=, so calling this twice on the same collection
                    ' counts the amount twice.
                    .Item("PGR1").Total += .Item("20").Total
                    ' Exempt is always zero here, so Gravado equals Total, including a negative
                    ' Cap2.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional vacation accrual "20A": looks up the vacation days for the worker type and
    ''' seniority in dbTIPOSINTEGRACION, turns them into a per-day factor days/365 and prices the
    ''' paid days (DNOM plus DPEND, plus one extra day in the case below) at the daily wage. The
    ''' same factor is stored as captured Cap1 of "21", so a later p_21_PRIMA_VACACIONAL_ on this
    ''' collection takes its captured branch with that factor. Unlike "20", this amount is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Days in the month of the period's start date, 28 to 31.
                        Dim nDiasMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Dim nDias_auxMesSemestre As Integer = 0

                        ' The extra day needs all five at once: a 31-day month, Categoria starting
                        ' with "Q", the last period of the month, a worker type starting with "C"
                        ' and PagoConfianza set. And evaluates every operand, so a null
                        ' TipoTrabajador raises even in a 30-day month.
                        If nDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            nDias_auxMesSemestre = 1
                        End If

                        ' Completed years of service; the +1 makes the first year 1.
                        Dim niAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim numdias As Integer = 0
                        Dim porcentajeprima As Double = 0
                        ' Filter text built from the trimmed worker type and the seniority as
                        ' text; only the first matching row is read.
                        Dim rwTIPO As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & niAños & "'")
                        Dim fact_aguin As Double = 0

                        ' With no matching row the factor stays 0, so "20A".Total and "21".Cap1
                        ' both become 0.
                        If rwTIPO.Length > 0 Then
                            numdias = rwTIPO(0)("dias_vacaciones")
                            porcentajeprima = rwTIPO(0)("porcentaje_prima")
                            ' Example: 12 vacation days give 12 / 365 ≈ 0.032877.
                            fact_aguin = (numdias) / 365
                        End If

                        ' Because Cap1 now holds a fraction, a captured-branch premium would be
                        ' factor × wage × f_pvaca / 100, e.g. 0.032877 × 500 × 0.25 ≈ 4.11.
                        mCONCEPTOS.Item("21").Cap1 = fact_aguin
                        mCONCEPTOS.Item("21").Capturado = True

                        mCONCEPTOS.Item("20A").Cap1 = fact_aguin
                        ' Example: factor 0.032877, DNOM 15, DPEND 0, extra day 1, wage 500 gives
                        ' 0.032877 × 16 × 500 ≈ 263.01.
                        mCONCEPTOS.Item("20A").Total = fact_aguin * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + nDias_auxMesSemestre) * mTRABAJADOR.SueldoDiario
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
    ''' Vacation premium "21" entry point: a captured "21" is priced and split into exempt and taxed
    ''' here, while an uncaptured one is handed whole to the variant chosen by
    ''' gPARAMS02.TipoPrimaVacacional ("P", "A" or "C"); any other value leaves "21" as it was. This
    ''' captured branch adds nothing to EXEN or PGR1, unlike the variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' Exemption ceiling: 15 × UMA_Diario when the concept's Exento_UMA
                            ' flag is set, else 15 × SalarioMinimoDf; a daily base of 100 gives
                            ' 1500. IIf evaluates both arms before choosing.
                            Dim numa As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado Then
                                ' Priority is Cap1 as days, then Cap2 as amount, then zero.
                                ' Example: Cap1 6, wage 500, f_pvaca 25 gives 6 × 500 × 0.25 =
                                ' 750.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                                ' EX21 is cleared first, so a total of zero or less records no
                                ' exemption; Exento and Gravado of "21" are then left untouched.
                                mCONCEPTOS.Item("EX21").Total = 0
                                If mCONCEPTOS.Item("21").Total > 0 Then
                                    ' With an annual collection the allowance is what remains of
                                    ' the yearly ceiling; without one, the whole ceiling applies
                                    ' to this amount alone.
                                    If Not IsNothing(mCONCEPTOSANUALES) Then
                                        Dim CONCANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                        Dim nexen As Double
                                        ' In the first period of the year nothing has been used
                                        ' yet, so the full ceiling is available.
                                        If mPERIODO.IsAnioInicio Then
                                            nexen = numa
                                        Else
                                            ' Values equal as text give no allowance; otherwise
                                            ' the difference is taken, and a negative one is
                                            ' clamped to zero below.
                                            If numa.ToString = CONCANUAL.AcumuladoAnual.ToString Then
                                                nexen = 0
                                            Else
                                                ' Example: ceiling 1500 and yearly accumulated 1000
                                                ' leave 500.
                                                nexen = numa - CONCANUAL.AcumuladoAnual
                                            End If
                                        End If

                                        'Validar que la cantidad exenta no sea negativa.
                                        If nexen < 0 Then nexen = 0
                                        'Comprar la cantidad exenta vs lo ya exentado en el año
                                        If nexen > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                            'Ha llegado al 100% de la partida ya
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            ' Allowance above the amount exempts all of it:
                                            ' allowance 500, Total 400 gives Exento 400, Gravado
                                            ' 0.
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf nexen > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total < 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                                        Else
                                            ' Allowance below the amount exempts only the
                                            ' allowance: 500 against Total 800 gives Exento 500,
                                            ' Gravado 300; an allowance of 0 leaves everything
                                            ' taxed.
                                            If nexen > 0 Then
                                                mCONCEPTOS.Item("EX21").Total = nexen
                                                mCONCEPTOS.Item("21").Exento = nexen
                                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                            Else
                                                mCONCEPTOS.Item("EX21").Total = 0
                                                mCONCEPTOS.Item("21").Exento = 0
                                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without annual data: Total 2000 against a ceiling of 1500
                                    ' gives 1500 exempt and 500 taxed; a smaller total is fully
                                    ' exempt.
                                    If mCONCEPTOS.Item("21").Total > numa And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = numa
                                        mCONCEPTOS.Item("21").Exento = numa
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            Else
                                ' The variants receive the same four arguments and do all the work
                                ' themselves, including the EXEN accumulation.
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: the amount comes from captured Cap1 days, a Cap2 amount or a Cap3
    ''' percentage of vacation pay ("20" plus "20A"), or, when not captured, f_pvaca percent of that
    ''' vacation pay. It therefore reads the current totals of "20" and "20A" and gives up-to-date
    ''' results only after they are computed. The exemption is split as in the entry point, and EX21
    ''' is added to EXEN at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim numa As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim nexen As Double
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Example: "20" 3000 plus "20A" 263.01 is 3263.01; a Cap3 of
                                    ' 25 gives ≈ 815.75.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                ' The same formula with the worker's f_pvaca instead of Cap3.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' "20A".Cap1 holds the days/365 factor, so this sum is the "20"
                                ' days plus that fraction, e.g. 6 + 0.032877.
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            If Not IsNothing(mCONCEPTOSANUALES) Then
                                Dim CONCANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                ' First period of the year: full ceiling; later periods subtract
                                ' the yearly EX21 accumulation.
                                If mPERIODO.IsAnioInicio Then
                                    nexen = numa
                                Else
                                    If numa.ToString = CONCANUAL.AcumuladoAnual.ToString Then
                                        nexen = 0
                                    Else
                                        nexen = numa - CONCANUAL.AcumuladoAnual
                                    End If
                                End If

                                'Validar que la cantidad exenta no sea negativa.
                                If nexen < 0 Then nexen = 0
                                'Comprar la cantidad exenta vs lo ya exentado en el año
                                If nexen > mCONCEPTOS.Item("21").Total Then
                                    'Ha llegado al 100% de la partida ya
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    ' With no Total > 0 test here, a zero total with any allowance
                                    ' lands in this branch and records Exento 0.
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf nexen > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = nexen
                                    mCONCEPTOS.Item("21").Exento = nexen
                                    ' Allowance 500 and Total 800 give Exento 500, Gravado 300.
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                'Comprar la cantidad exenta vs lo ya exentado en el año
                                If mCONCEPTOS.Item("21").Total > numa And mCONCEPTOS.Item("21").Total > 0 Then
                                    '-Exento todo-
                                    mCONCEPTOS.Item("EX21").Total = numa
                                    ' Only this no-annual branch adds the taxed excess to PGR1:
                                    ' Total 2000 against ceiling 1500 adds 500. With annual data
                                    ' nothing reaches PGR1.
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - numa)
                                    mCONCEPTOS.Item("21").Exento = numa
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' EXEN accumulates with +=, so one call per calculation.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays a full premium only in the period whose window contains the
    ''' worker's anniversary in fiscal year Ejercicio. The window depends on
    ''' gPARAMS02.Frecuencia_PrimaVac: "PA" uses the period's own dates, while "IM" and "FM" use the
    ''' whole accumulation month but pay only in its first or last period. Outside the window "21"
    ''' and "EX21" are left alone, yet EXEN still receives EX21.Total as it currently stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim niAños As Double = 0
                            Dim CONCANUAL As CLS_CONCEPTO
                            Dim nexen, numa As Double
                            Dim cnd_f_vaca As Integer
                            Dim cnd_dif_f_vaca As Integer

                            Dim frpv As Date

                            Dim rwTIPO As DataRow()
                            numa = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim fecha, finicio, ffin As Date
                            ' The service start is FechaIngreso unless it is Date.MinValue, in
                            ' which case FechaAlta is used.
                            fecha = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            'Si la fecha del trabajador es bisiesto, esto no pasa
                            If Not mPERIODO.IsBisiesto And fecha.Day.ToString = "29" And fecha.Month.ToString = "2" Then
                                ' New Date with February 29 in a non-leap year throws, so a Feb 29
                                ' start is moved to Feb 28 when the period is not flagged leap.
                                fecha = fecha.AddDays(-1)
                            End If
                            ' The anniversary and the month bounds below are built as dates from
                            ' their parts, so they do not depend on the culture's date order.
                            frpv = New Date(mPERIODO.Ejercicio, fecha.Month, fecha.Day)

                            ' Stays False for any frequency other than "PA", "IM" or "FM", so no
                            ' premium is computed.
                            Dim setAniversario As Boolean = False

                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                finicio = mPERIODO.FechaInicial
                                ffin = mPERIODO.FechaFinal
                                setAniversario = True
                            End If

                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                finicio = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                                ' Dias_Mes is taken as the month's last day; a value past the real
                                ' month length makes New Date throw.
                                ffin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    setAniversario = True
                                End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    setAniversario = True
                                End If
                            End If

                            ' The worker's own days and percentage are the defaults, used only
                            ' when no table row matches.
                            cnd_f_vaca = mTRABAJADOR.f_vaca
                            cnd_dif_f_vaca = mTRABAJADOR.f_pvaca

                            ' The start must be before the window and the anniversary inside it,
                            ' inclusive. Example: hired 2015-06-10, "PA" period 2024-06-01 to
                            ' 2024-06-15, anniversary 2024-06-10 qualifies; a hire inside the
                            ' window does not.
                            If setAniversario And fecha < finicio And finicio <= frpv And ffin >= frpv Then
                                ' Days from the start to two months before the period start, over
                                ' 365. In the example: 2015-06-10 to 2024-04-01 is 3218 days, ≈
                                ' 8.82.
                                niAños = DateDiff(DateInterval.Day, fecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                                'En lugar de la razon después de la coma
                                niAños = Decimal.Truncate(niAños)
                                ' 8.82 truncates to 8, and adding 1 gives 9, which is looked up as
                                ' antiguedad '9'.
                                niAños += 1

                                rwTIPO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & niAños & "'")

                                If rwTIPO.Length > 0 Then
                                    cnd_f_vaca = rwTIPO(0)("dias_vacaciones")
                                    cnd_dif_f_vaca = rwTIPO(0)("porcentaje_prima")
                                End If
                                ' Example: 12 days at a wage of 500 and 25 percent gives 1500;
                                ' Cap1 keeps the 12 days.
                                mCONCEPTOS.Item("21").Total = cnd_f_vaca * mTRABAJADOR.SueldoDiario * (cnd_dif_f_vaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = cnd_f_vaca

                                If Not IsNothing(mCONCEPTOSANUALES) Then
                                    CONCANUAL = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        nexen = numa
                                    Else
                                        ' Same as-text equality test as the other variants, here
                                        ' with both sides trimmed.
                                        If numa.ToString.Trim = CONCANUAL.AcumuladoAnual.ToString.Trim Then
                                            nexen = 0
                                        Else
                                            nexen = numa - CONCANUAL.AcumuladoAnual
                                        End If
                                    End If
                                    'Validar que la cantidad exenta no sea negativo.
                                    If nexen < 0 Then nexen = 0
                                    'Comparar la cantidad exenta vs lo ya exentado en el año
                                    If nexen > mCONCEPTOS.Item("21").Total Then
                                        'Ha llegado al 100% de la partida ya
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        ' Allowance above the amount: fully exempt; below it: the
                                        ' allowance is exempt and the rest taxed; zero: fully
                                        ' taxed.
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf nexen > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = nexen
                                        mCONCEPTOS.Item("21").Exento = nexen
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf nexen = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                Else
                                    'Comprar la cantidad exenta vs lo ya exentado en el año
                                    If mCONCEPTOS.Item("21").Total > numa And mCONCEPTOS.Item("21").Total > 0 Then
                                        '-Exento todo
                                        mCONCEPTOS.Item("EX21").Total = numa
                                        ' As in the proportional variant, only the no-annual
                                        ' branch adds the excess over the ceiling to PGR1.
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - numa)
                                        mCONCEPTOS.Item("21").Exento = numa
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If
                            ' Runs on every call, including calls with no anniversary, adding
                            ' whatever EX21 holds at that point.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured premium: a captured Cap1 is a day count priced at the wage and f_pvaca, and f_pvaca
    ''' is written into Cap2 as the percentage used; a captured zero Cap1 takes Cap3 as the amount.
    ''' An uncaptured "21" keeps its Total but is still split and added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim nexen, numa As Double
                            Dim CONCANUAL As CLS_CONCEPTO
                            numa = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    ' Example: Cap1 10, wage 400, f_pvaca 25 gives Cap2 25 and
                                    ' Total 10 × 400 × 0.25 = 1000.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If
                            If Not IsNothing(mCONCEPTOSANUALES) Then
                                CONCANUAL = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    nexen = numa
                                Else
                                    ' There is no as-text equality shortcut here; equal values
                                    ' give 0 anyway, and a negative result is clamped below.
                                    nexen = numa - CONCANUAL.AcumuladoAnual
                                End If
                                'Validar que la cantidad exenta no sea negativa
                                If nexen < 0 Then nexen = 0
                                'Comparar la cantidad exenta vs lo ya exentado en el año
                                If nexen > mCONCEPTOS.Item("21").Total Then
                                    'Ha llegado al 100% de la partida ya
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    ' Allowance 500 and Total 400 give Exento 400, Gravado 0;
                                    ' Total 800 falls to the next branch with Exento 500, Gravado
                                    ' 300.
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ElseIf nexen > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = nexen
                                    mCONCEPTOS.Item("21").Exento = nexen
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                'Comprar la cantidad exenta vs lo ya exentado en el año
                                If mCONCEPTOS.Item("21").Total > numa And mCONCEPTOS.Item("21").Total > 0 Then
                                    '-Exento todo
                                    mCONCEPTOS.Item("EX21").Total = numa
                                    ' Taxed excess over the ceiling goes to PGR1 only when there
                                    ' is no annual collection.
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - numa)
                                    mCONCEPTOS.Item("21").Exento = numa
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            ' EXEN grows by the exempt part on every call.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium from a prior year, "21A": a captured Cap1 is the amount, an uncaptured entry keeps
    ''' its Total, and either way it is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2, Cap3 is copied to Total unchanged, with no
                ' percentage applied; if all three are zero, Total keeps its prior value.
                If .Item("22").Cap1 <> 0 Then ' se captura el porcentaje de prod
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' Added to PGR1 whether or not a Cap value was used.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured entry overwrites Total; otherwise the existing Total is still
                ' added to PGR1.
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' The deduction is stored negative: Cap1 200 gives Total −200 and Gravado
                    ' −200, and unlike the other concepts it is not added to PGR1.
                    .Item("24").Total = .Item("24").Cap1 * (-1)
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule as "22": the first nonzero Cap value is the amount as is, and when all
                ' are zero the prior Total is kept.
                If .Item("25").Cap1 <> 0 Then ' se captura el porcentaje
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the captured amount Cap1 of "27" over the days actually paid, using a divisor
    ''' chosen by company key and category factor.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim nDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim nDias_aux As Double
                        ' Paid days are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS;
                        ' for example 15 − 1 = 14. The result can be zero or negative, which
                        ' scales Total the same way.
                        nDias_aux = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        nDias_aux -= (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        If mCONCEPTOS.Item("27").Capturado Then
                            ' .ClaveCompania and .CategoriaFactor resolve to the innermost With,
                            ' the worker. Company "008" divides by 30, category "C" by 15, and any
                            ' other by the days in the period's month.
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * nDias_aux
                            Else
                                If .CategoriaFactor.Trim = "C" Then
                                    ' Example: Cap1 3000 and 14 days give 3000 / 15 × 14 = 2800.
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * nDias_aux
                                Else
                                    ' mensual
                                    mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / nDiasMes) * nDias_aux
                                End If
                            End If
                        End If
                        ' An uncaptured "27" keeps its prior Total, which is still added to PGR1.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
