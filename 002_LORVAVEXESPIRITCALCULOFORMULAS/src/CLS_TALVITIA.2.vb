' Computes payroll income concepts for overtime, double shifts, worked holidays and worked rest
' days, writing amounts into a concept collection keyed by codes such as "10", "11", "15", "17",
' "18" and "10C", with exempt companions "EX10", "EX17" and "EX18". The overtime routine merges
' time rows by week and splits each week's hours into double and triple hours. It calls private
' helpers that return arrays of pay, exempt share, taxable share and a running exempt total, then
' spends a per-week exempt cap across overtime, holiday, rest-day and fixed-hour pay in that
' order. The capture routines for 17 and 18 assign their exempt companions outright, and 17 (and
' 18 when captured) also assign Total, so whichever of them and the overtime routine runs last
' decides those values. Exempt caps come from a global parameter object, using either the UMA
' daily value or the minimum wage, and every routine shows exceptions in a message box instead of
' raising them.
Imports System.Windows.Forms
Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

#Region "INGRESOS_1-19"


    ''' <summary>
    ''' Builds concepts 10, 11, 17, 18 and 10C from the time-entry collection, and does nothing when
    ''' that collection is Nothing. Only 10, EX10 and 11 are reset first, so 17, 18, 10C, EX17, EX18
    ''' and EXEN are added onto whatever they held before the call.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then

        Else

            Try
                With mPERIODO
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim totalExentoAplicado As Double
                        Dim montoExento As Double
                        Dim nExentos As Double
                        With mTRABAJADOR
                            Dim Dobles As Double()
                            Dim Triples As Double()
                            Dim nSem As Integer
                            Dim AcumEx As Double = 0
                            Dim Festivo As Double()
                            Dim Descanso As Double()
                            Dim Fijas As Double()
                            Dim Hrs As CLS_TIEMPoEXTRA
                            ' HH holds one merged entry per run of consecutive rows with the same
                            ' week, keyed by the week number as text.
                            Dim HH As New CLS_TIEMPoEXTRA_COLLECTION
                            ' NUM ends as the count of raw rows, not merged weeks, and is later
                            ' passed as nExentos to every helper that takes it.
                            Dim NUM As Integer = 0
                            For Each HORAS As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                                NUM += 1
                                ' Rows are merged only while consecutive rows share the same week.
                                ' A week that comes back after another week starts a new entry
                                ' with the same key. The first row always starts a new entry.
                                If NUM = 1 OrElse HORAS.Semana <> nSem Then
                                    Hrs = New CLS_TIEMPoEXTRA
                                    Hrs.ClaveConcepto = HORAS.Semana.ToString
                                    HH.Add(Hrs)
                                Else
                                    Hrs = HH(HORAS.Semana.ToString)
                                End If
                                With Hrs

                                    ' All hour and day counters are summed, while the period key
                                    ' and week are taken from the latest row of the run.
                                    .DescansoActuales += HORAS.DescansoActuales
                                    .DescansoAnteriores += HORAS.DescansoAnteriores
                                    .DescansoTotal += HORAS.DescansoTotal
                                    .FestivoActual += HORAS.FestivoActual
                                    .FestivoAnteriores += HORAS.FestivoAnteriores
                                    .FestivoTotal += HORAS.FestivoTotal
                                    .HorasExtraActuales += HORAS.HorasExtraActuales
                                    .HorasExtraAnteriores += HORAS.HorasExtraAnteriores
                                    .HorasExtraTotales += HORAS.HorasExtraTotales
                                    .HorasExtra_fijas += HORAS.HorasExtra_fijas
                                    Hrs.ClavePeriodo = HORAS.ClavePeriodo
                                    Hrs.Semana = HORAS.Semana

                                End With
                                nSem = HORAS.Semana

                            Next
                            ' nSem is reused in the second loop to detect a week change, so it is
                            ' cleared first.
                            nSem = 0
                            ' This base sizes the weekly cap kept here; each helper picks its own
                            ' base from the flag passed to it, which for 17, 18 and 10C is that
                            ' concept's flag, not concept 10's.
                            Dim sueldoMinimo As Double = IIf(mCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            For Each HORAS As CLS_TIEMPoEXTRA In HH
                                ' The cap is 10 base days when the period category starts with
                                ' "Q", otherwise 5; a base of 100 in a "Q" period gives 1000. It
                                ' is rebuilt for every merged entry, so each week starts with a
                                ' full cap that concepts 10, 17, 18 and 10C then spend in that
                                ' order.
                                Dim recibos As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                                montoExento = sueldoMinimo * recibos

                                ' AcumEx, the running exempt total passed to the helpers, restarts
                                ' only when the week differs from the last non-truncated week
                                ' processed.
                                If HORAS.Semana <> nSem Then
                                    AcumEx = 0

                                End If
                                nExentos = NUM
                                Dim Maximo As Integer = 9

                                With HORAS

                                    ' Up to 9 of the current overtime hours are doubles and the
                                    ' excess is triple: 12 hours gives 9 doubles and 3 triples.
                                    ' These are added to counters on the merged entry.
                                    .HorasExtraDobles += IIf(HORAS.HorasExtraActuales >= Maximo, Maximo, HORAS.HorasExtraActuales)
                                    .HorasExtraTriples += IIf(HORAS.HorasExtraActuales >= Maximo, HORAS.HorasExtraActuales - Maximo, 0)


                                End With
                                ' Hrs here is the variable from the merge loop, because VB names
                                ' ignore case, so the truncation check reads the last merged entry
                                ' rather than the current one; when it is true none of the week's
                                ' pay is computed.
                                If hrs.IsSemanaTrunca = False Then
                                    ' Dobles holds pay (0), exempt to apply (1), taxable (2) and
                                    ' the helper's running exempt (3).
                                    Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HORAS.HorasExtraDobles, 0, nExentos, AcumEx, mCONCEPTOS.Item("10").Exento_UMA)
                                    With mCONCEPTOS
                                        .Item("10").Cap1 += HORAS.HorasExtraDobles
                                        .Item("10").Total += Dobles(0)
                                        ' AcumEx grows by index 3, which is itself a running total
                                        ' including the AcumEx passed in, or the helper's cap when
                                        ' that is exceeded.
                                        AcumEx += Dobles(3)
                                        totalExentoAplicado = Dobles(1)
                                        ' If the helper's exempt meets or exceeds what is left of
                                        ' the weekly cap, only the remainder is exempted and the
                                        ' cap is used up; otherwise the helper's exempt is applied
                                        ' and subtracted, never going below zero. Example: cap 500
                                        ' and exempt 450 leave 50 for the following concepts.
                                        If totalExentoAplicado >= montoExento Then
                                            .Item("EX10").Total += montoExento
                                            .Item("10").Exento += montoExento
                                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                            montoExento = 0
                                        Else
                                            .Item("EX10").Total += Dobles(1)
                                            .Item("10").Exento += Dobles(1)
                                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                            montoExento -= Dobles(1)
                                            montoExento = IIf(montoExento <= 0, 0, montoExento)
                                        End If

                                        ' Triple hours are fully taxable, so concept 11 takes no
                                        ' share of the weekly cap.
                                        Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HORAS.HorasExtraTriples)
                                        .Item("11").Cap1 += HORAS.HorasExtraTriples
                                        .Item("11").Total += Triples(0)
                                        .Item("11").Exento = 0
                                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                        ' Holiday pay gets the cap left after doubles; the helper
                                        ' rounds the days up and overwrites nExentos itself, so
                                        ' the value passed here does not reach its cap.
                                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HORAS.FestivoActual, 0, nExentos, AcumEx, mCONCEPTOS.Item("17").Exento_UMA)
                                        .Item("17").Cap1 += HORAS.FestivoActual
                                        .Item("17").Total += Festivo(0)
                                        AcumEx += Festivo(3)
                                        totalExentoAplicado = Festivo(1)
                                        ' When the remaining cap is already zero, the nested
                                        ' branch only recomputes the taxable part, leaving this
                                        ' week's holiday pay fully taxable.
                                        If totalExentoAplicado >= montoExento Then
                                            If montoExento > 0 Then
                                                .Item("EX17").Total += montoExento
                                                .Item("17").Exento += montoExento
                                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                                montoExento = 0
                                            Else
                                                If .Item("17").Total <> 0 Then
                                                    .Item("EX17").Total += 0
                                                    .Item("17").Exento += 0
                                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                                    montoExento = 0
                                                End If
                                            End If

                                        ElseIf totalExentoAplicado <> 0 Then
                                            .Item("EX17").Total += totalExentoAplicado
                                            .Item("17").Exento += totalExentoAplicado
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            montoExento -= totalExentoAplicado
                                            montoExento = IIf(montoExento <= 0, 0, montoExento)
                                        Else
                                            If .Item("17").Total <> 0 And totalExentoAplicado > 0 Then
                                                .Item("EX17").Total += 0
                                                .Item("17").Exento += 0
                                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                                montoExento = 0
                                            End If

                                        End If


                                        ' Rest-day pay gets what is left after holidays; the
                                        ' helper's own cap is 5 base days times NUM, the raw row
                                        ' count.
                                        Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HORAS.DescansoActuales, 0, nExentos, AcumEx, mCONCEPTOS.Item("18").Exento_UMA)
                                        .Item("18").Cap1 += HORAS.DescansoActuales
                                        .Item("18").Total += Descanso(0)
                                        AcumEx += Descanso(3)
                                        totalExentoAplicado = Descanso(1)
                                        ' Same cap rule as for holidays but requiring a positive
                                        ' cap; in the last branch, rest-day pay that receives no
                                        ' exempt still zeroes the cap, leaving nothing for fixed
                                        ' hours this week.
                                        If totalExentoAplicado >= montoExento And montoExento > 0 Then
                                            .Item("EX18").Total += montoExento
                                            .Item("18").Exento += montoExento
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            montoExento = 0
                                        ElseIf totalExentoAplicado > 0 And montoExento > 0 And totalExentoAplicado < montoExento Then
                                            .Item("EX18").Total += Descanso(1)
                                            .Item("18").Exento += Descanso(1)
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            montoExento -= Descanso(1)
                                            montoExento = IIf(montoExento <= 0, 0, montoExento)
                                        Else
                                            If .Item("18").Total <> 0 And totalExentoAplicado >= 0 Then
                                                .Item("EX18").Total += 0
                                                .Item("18").Exento += 0
                                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                                montoExento = 0
                                            End If
                                        End If
                                        ' Fixed hours come last; their helper keeps no running
                                        ' total, so AcumEx grows by the exempt amount at index 1
                                        ' rather than index 3.
                                        Fijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HORAS.HorasExtra_fijas, 0, nExentos, AcumEx, mCONCEPTOS.Item("10C").Exento_UMA)
                                        .Item("10C").Cap1 += HORAS.HorasExtra_fijas
                                        .Item("10C").Total += Fijas(0)
                                        AcumEx += Fijas(1)
                                        totalExentoAplicado = Fijas(1)
                                        If totalExentoAplicado >= montoExento And montoExento > 0 Then
                                            ' The exempt part of concept 10C is added to EX10,
                                            ' since 10C has no companion of its own here.
                                            .Item("EX10").Total += montoExento
                                            .Item("10C").Exento += montoExento
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            montoExento = 0
                                        ElseIf totalExentoAplicado > 0 And montoExento > 0 And totalExentoAplicado < montoExento Then
                                            .Item("EX10").Total += Fijas(1)
                                            .Item("10C").Exento += Fijas(1)
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            montoExento -= Fijas(1)
                                            montoExento = IIf(montoExento <= 0, 0, montoExento)
                                        Else
                                            If .Item("10C").Total <> 0 And totalExentoAplicado >= 0 Then
                                                .Item("EX10").Total += 0
                                                .Item("10C").Exento += 0
                                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                                montoExento = 0
                                            End If
                                        End If
                                    End With

                                    ' nSem only advances on non-truncated weeks, so a truncated
                                    ' week does not count as a week change for the AcumEx reset.
                                    nSem = HORAS.Semana
                                End If
                            Next
                        End With

                        With mCONCEPTOS
                            ' EXEN is added to rather than set, and reads EX17 and EX18 as they
                            ' stand, including anything a capture routine wrote before this call.
                            .Item("EXEN").Total += .Item("EX10").Total
                            .Item("EXEN").Total += .Item("EX17").Total
                            .Item("EXEN").Total += .Item("EX18").Total
                        End With

                    End With
                End With

            Catch ex As Exception
                ' Any exception is shown and swallowed; amounts already written to the concepts
                ' stay as they are.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

            End Try
        End If

    End Function


    ''' <summary>
    ''' Returns a five-element array: pay at twice the hourly rate (daily salary over 8), exempt
    ''' share, taxable share and running exempt total; zero or negative hours give all zeros. Its
    ''' own cap is 10 or 5 base days by period category, as in the caller. On an exception it shows
    ''' a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal Horas As Double, _
                        ByVal MontoAnterior As Double, _
                        ByVal nExentos As Integer, _
                        ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retVALOR(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim recibos As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim montoExento As Double = UMA * recibos

                        ' Example: daily salary 400 and 9 hours give 400 / 8 * 2 * 9 = 900.
                        retVALOR(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas  'sin exento

                        ' At or below the minimum wage the whole pay is exempt and the taxable
                        ' share at index 2 stays zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            retVALOR(1) = retVALOR(0)
                            retVALOR(3) = retVALOR(0)

                        Else
                            ' Otherwise half the pay is exempt up to the cap: with a cap of 500,
                            ' pay of 900 gives 450 exempt and 450 taxable, while pay of 1200 gives
                            ' 500 exempt and 700 taxable.
                            If retVALOR(0) / 2 <= montoExento Then

                                retVALOR(1) = retVALOR(0) / 2
                                retVALOR(2) = retVALOR(0) / 2
                                retVALOR(3) = retVALOR(0) / 2

                            Else

                                retVALOR(1) = montoExento
                                retVALOR(2) = retVALOR(0) - montoExento
                                retVALOR(3) = montoExento

                            End If
                        End If


                        ' If AcumEx plus this exempt passes the cap, the exempt is cut to what the
                        ' cap leaves, not below zero, and index 3 becomes the cap; cap 500, AcumEx
                        ' 300 and exempt 450 give exempt 200. Otherwise index 3 is the new running
                        ' total.
                        If AcumEx + retVALOR(3) > montoExento Then
                            retVALOR(1) = montoExento - AcumEx
                            If retVALOR(1) < 0 Then retVALOR(1) = 0

                            retVALOR(3) = montoExento
                        Else
                            retVALOR(3) = AcumEx + retVALOR(3)
                        End If


                    End If

                End With
            End With
            Return retVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays triple hours at three times daily salary over 8 and reports the whole amount as taxable
    ''' at index 2; 400 daily and 3 hours give 450. The array has four elements and index 1 stays
    ''' zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal Horas As Double) As Double()
        Dim retVALOR(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    retVALOR(0) = (.SueldoDiario / 8) * 3 * Horas  'sin exento
                    retVALOR(2) = retVALOR(0)
                    retVALOR(2) = retVALOR(0)
                End If
            End With


            Return retVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and running-total handling as the double-hours helper, but on days paid at twice
    ''' the daily salary, with a cap of 5 base days per day worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal Dias As Double, _
                        ByVal MontoAnterior As Double, _
                        ByVal nExentos As Double, _
                        ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retVALOR(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO


                    If Dias > 0 Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Fractional days count as a whole day for the cap: 1.5 days gives 2,
                        ' while 2 stays 2.
                        nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim montoExento As Double = UMA * 5 * nExentos
                        ' Example: 400 daily and 1.5 days give 1200 pay; with a base of 100 the
                        ' cap is 1000, so above the minimum wage the exempt half is 600.
                        retVALOR(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias) 'sin exento

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            retVALOR(1) = retVALOR(0)
                            retVALOR(3) = retVALOR(0)

                        Else
                            If retVALOR(0) / 2 <= montoExento Then

                                retVALOR(1) = retVALOR(0) / 2
                                retVALOR(2) = retVALOR(0) / 2
                                retVALOR(3) = retVALOR(0) / 2

                            Else

                                retVALOR(1) = montoExento
                                retVALOR(2) = retVALOR(0) - montoExento
                                retVALOR(3) = montoExento

                            End If
                        End If

                        If AcumEx + retVALOR(3) > montoExento Then
                            retVALOR(1) = montoExento - AcumEx
                            If retVALOR(1) < 0 Then retVALOR(1) = 0
                            retVALOR(3) = montoExento
                        Else
                            retVALOR(3) = AcumEx + retVALOR(3)
                        End If


                    End If


                End With
            End With

            Return retVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as the holiday helper except the cap uses nExentos as passed, which from the overtime
    ''' routine is its raw row count: 3 rows and a base of 100 give a cap of 1500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal Dias As Double, _
                   ByVal MontoAnterior As Double, _
                   ByVal nExentos As Double, _
                   ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim retVALOR(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO


                    If Dias > 0 Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim montoExento As Double = UMA * 5 * nExentos
                        retVALOR(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias) 'sin exento


                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            retVALOR(1) = retVALOR(0)
                            retVALOR(3) = retVALOR(0)

                        Else
                            If retVALOR(0) / 2 <= montoExento Then

                                retVALOR(1) = retVALOR(0) / 2
                                retVALOR(2) = retVALOR(0) / 2
                                retVALOR(3) = retVALOR(0) / 2

                            Else

                                retVALOR(1) = montoExento
                                retVALOR(2) = retVALOR(0) - montoExento
                                retVALOR(3) = montoExento

                            End If
                        End If

                        If AcumEx + retVALOR(3) > montoExento Then
                            retVALOR(1) = montoExento - AcumEx
                            If retVALOR(1) < 0 Then retVALOR(1) = 0
                            retVALOR(3) = montoExento
                        Else
                            retVALOR(3) = AcumEx + retVALOR(3)
                        End If


                    End If


                End With
            End With

            Return retVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays fixed hours at twice the daily salary over 7 per hour, so 350 daily gives 100 per hour,
    ''' with a cap of 5 base days and half exempt above the minimum wage. It does not adjust for a
    ''' running total, so index 3 is only this call's exempt amount.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal Horas As Double, _
                        ByVal MontoAnterior As Double, _
                        ByVal nExentos As Integer, _
                        ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim retVALOR(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim montoExento As Double = UMA * 5

                        retVALOR(0) = (mTRABAJADOR.SueldoDiario / 7 * 2) * Horas  'sin exento

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            retVALOR(1) = retVALOR(0)
                            retVALOR(3) = retVALOR(0)

                        Else
                            If retVALOR(0) / 2 <= montoExento Then

                                retVALOR(1) = retVALOR(0) / 2
                                retVALOR(2) = retVALOR(0) / 2
                                retVALOR(3) = retVALOR(0) / 2

                            Else

                                retVALOR(1) = montoExento
                                retVALOR(2) = retVALOR(0) - montoExento
                                retVALOR(3) = montoExento

                            End If
                        End If


                    End If
                End With
            End With
            Return retVALOR

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double shifts are fully taxable. When captured, Cap1 counts shifts at twice the daily
    ''' salary, failing that Cap2 is taken as an amount, else zero; when not captured only Cap1 is
    ''' used. Example: 2 shifts at 400 daily give 1600.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets holiday pay from captured days (Cap1, at twice the daily salary) plus a captured amount
    ''' (Cap2), and adds it to PGR1, so calling this twice adds it twice there.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' The base is the UMA only when AplicaUma is exactly "SI"; any other value
                        ' uses the minimum wage.
                        Dim UMA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = 0

                        ' Half the total is exempt, capped at 5 base days for fewer than 2 days
                        ' and 10 for 2 or more. Example: 1 day at 400 daily gives 800 and half is
                        ' 400; with a base of 100 the cap is 500, so 400 is exempt.
                        If mCONCEPTOS.Item("17").Cap1 < 2 Then
                            If mCONCEPTOS.Item("17").Total / 2 > (UMA * 5) Then
                                mCONCEPTOS.Item("17").Exento = UMA * 5
                            Else
                                mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                            End If
                        Else
                            If mCONCEPTOS.Item("17").Total / 2 > (UMA * 10) Then
                                mCONCEPTOS.Item("17").Exento = UMA * 10
                            Else
                                mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                            End If
                        End If


                        ' EX17 is assigned, not added, replacing any holiday exemption the
                        ' overtime routine accumulated.
                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same exempt rule as concept 17, but the total is only recomputed when captured, otherwise
    ''' the existing Total is used, and nothing is added to PGR1.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim UMA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTOS.Item("18").Capturado = True Then

                            If mCONCEPTOS.Item("18").Cap1 <> 0 Then
                                mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                            ElseIf mCONCEPTOS.Item("18").Cap2 <> 0 Then
                                mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap2
                            Else
                                mCONCEPTOS.Item("18").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("18").Exento = 0
                        If mCONCEPTOS.Item("18").Cap1 < 2 Then
                            If mCONCEPTOS.Item("18").Total / 2 > (UMA * 5) Then
                                mCONCEPTOS.Item("18").Exento = UMA * 5
                            Else
                                mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            End If
                        Else
                            If mCONCEPTOS.Item("18").Total / 2 > (UMA * 10) Then
                                mCONCEPTOS.Item("18").Exento = UMA * 10
                            Else
                                mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            End If
                        End If

                        ' EX18 is overwritten in the same way as EX17.
                        mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                        mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
