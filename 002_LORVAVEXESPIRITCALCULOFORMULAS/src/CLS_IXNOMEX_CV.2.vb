' Computes several payroll concepts for one worker in one period by reading and writing entries of
' the shared concept collection, keyed by codes such as "05", "06", "08A", "10" and "PGR1". Most
' calculations follow one pattern: a captured value wins, otherwise a value is derived from the
' worker's daily salary, movement dates or overtime rows, and then the entry's Total is split into
' Exento and Gravado. Several methods add into shared accumulators (PGR1, PGR2, EXEN, EX10, EX17,
' EX18), so the order in which the caller runs them matters, and p_08A reads concept 31, which
' must already hold its result. The overtime method groups rows by week and spends a weekly exempt
' cap across double hours, holidays, rest days and fixed hours through the private helpers at the
' end. Every method catches its own exceptions and shows them in a message box, so the caller
' keeps going with whatever values were already written.
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic.DateInterval

Partial Public Class CLS_IXNOMEX_CV : Implements I_FORMULARIO


    ''' <summary>
    ''' Pays the days that fell between a hire or rehire in the previous period and the start of
    ''' this one, storing the day count in DPEND and the money amount in 05.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal Operacion As String)

        ' Any exception is shown to the user and swallowed, leaving DPEND and 05 with whatever was
        ' written before the failure.
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so a captured zero or an operation other than "N"
                ' leaves them at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND is a number of days and takes priority over everything else; a
                ' captured zero pays nothing.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 = 0 Then
                    Else
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Days times daily salary, for example 3 captured days at a daily salary
                        ' of 400 give 05 a total of 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured 05 is taken as a ready-made amount rather than a day count, so it is
                ' not multiplied by the salary.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 = 0 Then

                    Else
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Days are derived only for operation "N", and only when the worker had no
                    ' perceptions in the previous period.
                    If Operacion.Trim = "N" Then

                        ' The first branch covers a worker whose last movement is "A" or "R"; the
                        ' second covers a worker with a blank last movement, who is measured from
                        ' the hire date instead.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' Both bounds are inclusive, so a movement on the first or last day of
                            ' the previous period still counts.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days, so a movement six
                                ' days before this period's start yields 6.
                                .Item("DPEND").Total = DateDiff(DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after this period's start would give a negative
                                ' count, which is clamped to zero.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                ' Cap1 of 05 mirrors the day count so the paid amount can be
                                ' traced back to its days.
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If
                        End If

                    End If

                End If
                ' Concept 05 is always fully taxable: Exento is forced to zero and Gravado equals
                ' the whole total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch XError As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & XError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 06 as a fully exempt amount.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, Total is not reset here, so it keeps whatever value it held
                ' on entry.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole total goes to Exento and none to Gravado, the reverse of concepts 05,
                ' 07 and 08.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch XError As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & XError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles concept 07 as fully taxable and adds it to the PGR1 accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is a running sum shared with 08, 10C and the overtime method, so it is not
                ' reset here and grows with each call.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch XError As Exception
            MessageBox.Show("p_07_CompensacionRET : " & XError.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Settles concept 08 the same way as 07, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, Total keeps its value on entry and that value is still added
                ' to PGR1.
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch XError As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & XError.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08A as the gap between sixteen days of a base wage and the amount already
    ''' in concept 31, then adds it to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The total is reset so that, when no capture exists and concept 31 is zero, 08A
                ' ends at zero.
                .Item("08A").Total = 0
                With mTRABAJADOR
                    ' The worker's kardex is loaded before the calculation; nothing in this method
                    ' reads its result directly.
                    .LoadKardexBasico()
                End With
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1

                Else

                    ' The base is the daily UMA when the concept's AplicaUma flag is exactly "SI",
                    ' otherwise the daily minimum wage.
                    Dim SalarioMinimo As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Sixteen days of the base, for example a base of 100 gives 1600.
                    Dim SubsidioMensual As Double = SalarioMinimo * 16
                    If (.Item("31").Total <> 0) Then 'CALCULO DEL SUBSIDIO AL EMPLEO CCT.

                        ' With a base of 100 and concept 31 at 400 the result is 1600 minus 400,
                        ' or 1200; if concept 31 exceeds the sixteen-day amount the result is
                        ' negative and PGR2 is reduced.
                        .Item("08A").Total = SubsidioMensual - .Item("31").Total

                    End If
                End If
                ' PGR2 is a shared running sum and is added to, not overwritten.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch XError As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & XError.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns the worker's overtime rows into pay for double hours (10), triple hours (11), holidays
    ''' (17), rest days (18) and fixed hours (10C), spending a weekly exempt cap across them and
    ''' feeding the exempt parts into EX10, EX17, EX18 and finally EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection the method leaves every concept untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim HorExtPagar As CLS_TIEMPoEXTRA
                        ' Only these three totals are reset; every other field this method adds to
                        ' starts from whatever it holds on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim ACUM_EXEN As Double = 0
                        Dim NewList As New CLS_TIEMPoEXTRA_COLLECTION

                        Dim SemanaAnt As Integer = 0
                        Dim i As Integer = 0
                        ' First pass: merges consecutive rows of the same week into one entry
                        ' keyed by the week number as text, summing every hour and day field; i
                        ' ends as the number of raw rows.
                        For Each HoraExtra As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            i += 1
                            'primer renglon
                            If HoraExtra.Semana <> SemanaAnt Then
                                HorExtPagar = New CLS_TIEMPoEXTRA
                                HorExtPagar.ClaveConcepto = HoraExtra.Semana.ToString
                            Else
                                HorExtPagar = NewList.Item(HoraExtra.Semana.ToString)
                            End If
                            'armamos los dias y horas para pagar si es que hay mas de un regreso y salidas

                            'total de dias a pagar.
                            'total de horas extras para pagar
                            HorExtPagar.DescansoActuales += HoraExtra.DescansoActuales
                            HorExtPagar.DescansoAnteriores += HoraExtra.DescansoAnteriores
                            HorExtPagar.DescansoTotal += HoraExtra.DescansoTotal
                            HorExtPagar.FestivoActual += HoraExtra.FestivoActual
                            HorExtPagar.FestivoAnteriores += HoraExtra.FestivoAnteriores
                            HorExtPagar.FestivoTotal += HoraExtra.FestivoTotal
                            HorExtPagar.HorasExtraActuales += HoraExtra.HorasExtraActuales
                            HorExtPagar.HorasExtraAnteriores += HoraExtra.HorasExtraAnteriores
                            HorExtPagar.HorasExtraTotales += HoraExtra.HorasExtraTotales

                            HorExtPagar.HorasExtra_fijas += HoraExtra.HorasExtra_fijas


                            HorExtPagar.ClavePeriodo = HoraExtra.ClavePeriodo
                            HorExtPagar.Semana = HoraExtra.Semana
                            NewList.Add(HorExtPagar)
                            SemanaAnt = HoraExtra.Semana
                        Next

                        SemanaAnt = 0

                        ' The exempt base is the daily UMA when concept 10 has Exento_UMA set,
                        ' otherwise the daily minimum wage.
                        Dim v_ExentoUMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each HoraExtra As CLS_TIEMPoEXTRA In NewList
                            ' Quincenal periods, whose category starts with "Q", allow ten days of
                            ' base as exempt cap, other periods five, so with a base of 100 the
                            ' cap is 1000 or 500.
                            Dim Limite_Dobles As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is recomputed for every grouped entry, so each week starts
                            ' with a full allowance that is then spent down by doubles, holidays,
                            ' rest days and fixed hours in that order.
                            Dim TopeDoblesExentas As Double = v_ExentoUMA * Limite_Dobles

                            ' The running exempt sum passed to the helpers restarts at each new
                            ' week.
                            If HoraExtra.Semana <> SemanaAnt Then
                                ACUM_EXEN = 0
                            End If

                            Dim nExentos As Double = i
                            ' The first 18 actual hours ("Q" periods) or 9 hours (others) are paid
                            ' double and the rest triple, so 12 hours in a weekly period give 9
                            ' doubles and 3 triples.
                            Dim Limite_HorasDobles As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim nDoblesPagar As Integer = Limite_HorasDobles

                            HoraExtra.HorasExtraDobles += IIf(HoraExtra.HorasExtraActuales >= nDoblesPagar, nDoblesPagar, HoraExtra.HorasExtraActuales)
                            HoraExtra.HorasExtraTriples += IIf(HoraExtra.HorasExtraActuales >= nDoblesPagar, (HoraExtra.HorasExtraActuales - nDoblesPagar), 0)


                            ' The check reads HorExtPagar, the last entry built by the grouping
                            ' pass, not the entry currently being processed.
                            If Not HorExtPagar.IsSemanaTrunca Then
                                Dim ArrDobles() As Double
                                ' The returned array holds the gross pay at 0, the exempt part at
                                ' 1, the taxable part at 2 and the running exempt sum at 3.
                                ArrDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HoraExtra.HorasExtraDobles, 0, nExentos, ACUM_EXEN, mCONCEPTOS.Item("10").Exento_UMA)
                                .Item("10").Cap1 += HoraExtra.HorasExtraDobles
                                .Item("10").Total += ArrDobles(0)
                                ACUM_EXEN += ArrDobles(3)
                                Dim AuxDobleExenta As Double = ArrDobles(1)
                                ' Once the exempt part reaches the remaining cap, only the cap is
                                ' credited as exempt and no cap is left for the concepts that
                                ' follow this week.
                                If AuxDobleExenta >= TopeDoblesExentas Then
                                    .Item("EX10").Total += TopeDoblesExentas
                                    .Item("10").Exento += TopeDoblesExentas
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    TopeDoblesExentas = 0
                                Else
                                    .Item("EX10").Total += CDbl(ArrDobles(1))
                                    ' Only in this branch is the taxable part of the doubles added
                                    ' to PGR1.
                                    .Item("PGR1").Total += CDbl(ArrDobles(2))

                                    .Item("10").Exento += CDbl(ArrDobles(1))
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    ' The cap shrinks by what was just exempted and never goes
                                    ' below zero.
                                    TopeDoblesExentas -= ArrDobles(1)
                                    TopeDoblesExentas = IIf(TopeDoblesExentas <= 0, 0, TopeDoblesExentas)
                                End If
                                '------------
                                Dim ArrTriples() As Double
                                ' Triple hours are fully taxable; their whole pay goes to concept
                                ' 11 and to PGR1.
                                ArrTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HoraExtra.HorasExtraTriples)
                                .Item("11").Cap1 += HoraExtra.HorasExtraTriples
                                .Item("11").Total += ArrTriples(0)
                                .Item("PGR1").Total += ArrTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '-------------
                                Dim ArrFes() As Double
                                ' Holiday pay uses the exempt flag of concept 17; its results are
                                ' read at index 0 for the pay, 1 for the exempt part and 3 for the
                                ' running exempt sum.
                                ArrFes = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HoraExtra.FestivoActual, 0, nExentos, ACUM_EXEN, mCONCEPTOS.Item("17").Exento_UMA)
                                '-------------
                                .Item("17").Cap1 += HoraExtra.FestivoActual
                                .Item("17").Total += ArrFes(0)
                                ACUM_EXEN += CDbl(ArrFes(3))
                                AuxDobleExenta = ArrFes(1)
                                ' Entered when the holiday exemption reaches the remaining cap, or
                                ' when some cap remains and holiday days were actually paid.
                                If AuxDobleExenta >= TopeDoblesExentas Or (TopeDoblesExentas > 0 And .Item("17").Total <> 0 And HoraExtra.FestivoActual > 0) Then
                                    ' With cap remaining, the full holiday exemption is credited
                                    ' and the cap is then used up for the rest of this week.
                                    If TopeDoblesExentas > 0 Then
                                        .Item("EX17").Total += CDbl(ArrFes(1))
                                        .Item("17").Exento += CDbl(ArrFes(1))
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TopeDoblesExentas = 0
                                    Else
                                        If .Item("17").Total <> 0 And AuxDobleExenta > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            TopeDoblesExentas = 0
                                        End If
                                    End If
                                Else
                                    ' Below the cap, the holiday exemption is credited and the cap
                                    ' is reduced by the same amount.
                                    If AuxDobleExenta <> 0 Then
                                        .Item("EX17").Total += CDbl(AuxDobleExenta)
                                        .Item("17").Exento += CDbl(AuxDobleExenta)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        TopeDoblesExentas -= AuxDobleExenta
                                        TopeDoblesExentas = IIf(TopeDoblesExentas <= 0, 0, TopeDoblesExentas)
                                    Else
                                        If .Item("17").Total <> 0 And AuxDobleExenta > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            TopeDoblesExentas = 0

                                        End If
                                    End If
                                End If
                                '-------------
                                Dim ArDesc() As Double
                                ' Rest-day pay uses the exempt flag of concept 18 and is read
                                ' through the same index layout as the holiday result.
                                ArDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HoraExtra.DescansoActuales, 0, nExentos, ACUM_EXEN, mCONCEPTOS.Item("18").Exento_UMA)
                                '-------------
                                .Item("18").Cap1 += HoraExtra.DescansoActuales
                                .Item("18").Total += ArDesc(0)
                                ACUM_EXEN += CDbl(ArDesc(3))
                                ' Here the comparison uses the running exempt sum at index 3
                                ' rather than the exempt part at index 1.
                                AuxDobleExenta = ArDesc(3)

                                ' When the running sum reaches a positive remaining cap, exactly
                                ' the remaining cap is credited to 18 and EX18.
                                If AuxDobleExenta >= TopeDoblesExentas And TopeDoblesExentas > 0 Then
                                    .Item("EX18").Total += CDbl(TopeDoblesExentas)
                                    .Item("18").Exento += CDbl(TopeDoblesExentas)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TopeDoblesExentas = 0
                                Else
                                    ' Between zero and the cap, the rest-day exempt part at index
                                    ' 1 is credited and the cap reduced.
                                    If AuxDobleExenta > 0 And TopeDoblesExentas > 0 And AuxDobleExenta < TopeDoblesExentas Then
                                        .Item("EX18").Total += CDbl(ArDesc(1))
                                        .Item("18").Exento += CDbl(ArDesc(1))
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        TopeDoblesExentas -= ArDesc(1)
                                        TopeDoblesExentas = IIf(TopeDoblesExentas <= 0, 0, TopeDoblesExentas)
                                    Else
                                        ' Otherwise the cap is set to zero whenever rest-day pay
                                        ' exists, so fixed hours later in the week get no
                                        ' exemption.
                                        If .Item("18").Total <> 0 And AuxDobleExenta >= 0 Then
                                            .Item("EX18").Total += CDbl(0)
                                            .Item("18").Exento += CDbl(0)
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            TopeDoblesExentas = 0
                                        End If
                                    End If
                                End If
                                '-------------DOBLES FIJAS-------
                                Dim ArrDoblesFijas() As Double
                                ' Fixed hours use the exempt flag of concept 10C; their exempt
                                ' part is credited to EX10, the same bucket as ordinary double
                                ' hours.
                                ArrDoblesFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HoraExtra.HorasExtra_fijas, 0, nExentos, ACUM_EXEN, mCONCEPTOS.Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += HoraExtra.HorasExtra_fijas
                                .Item("10C").Total += ArrDoblesFijas(0)
                                ACUM_EXEN += ArrDoblesFijas(1)
                                AuxDobleExenta = ArrDoblesFijas(1)
                                ' Same three-way split as rest days: credit the whole remaining
                                ' cap, credit the exempt part, or close the cap.
                                If AuxDobleExenta >= TopeDoblesExentas And TopeDoblesExentas > 0 Then
                                    .Item("EX10").Total += CDbl(TopeDoblesExentas)
                                    .Item("10C").Exento += CDbl(TopeDoblesExentas)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TopeDoblesExentas = 0
                                Else
                                    If AuxDobleExenta > 0 And TopeDoblesExentas > 0 And AuxDobleExenta < TopeDoblesExentas Then
                                        .Item("EX10").Total += CDbl(ArrDoblesFijas(1))
                                        .Item("10C").Exento += CDbl(ArrDoblesFijas(1))
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        TopeDoblesExentas -= ArDesc(1)
                                        TopeDoblesExentas = IIf(TopeDoblesExentas <= 0, 0, TopeDoblesExentas)
                                    Else
                                        If .Item("10C").Total <> 0 And AuxDobleExenta >= 0 Then
                                            .Item("EX10").Total += CDbl(0)
                                            .Item("10C").Exento += CDbl(0)
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            TopeDoblesExentas = 0
                                        End If
                                    End If
                                End If
                                '--------------DOBLES FIJAS--------
                                SemanaAnt = HoraExtra.Semana
                            End If

                        Next
                        ' The three exempt buckets are folded into the global EXEN accumulator,
                        ' which is added to and not reset here.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch XError As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & XError.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prices triple overtime as three times the hourly wage, with the hourly wage taken as a day's
    ''' salary over eight hours.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                ' Four slots: 0 is the pay and 2 the taxable part; 1 and 3 stay zero, so triples
                ' carry no exemption.
                Dim Pago_(3) As Double
                ' Zero or negative hours return an all-zero array.
                If Horas > 0 Then
                    ' For example a daily salary of 400 and 2 hours give 400 / 8 * 3 * 2 = 300.
                    Pago_(0) = .SueldoDiario / 8 * 3 * Horas
                    Pago_(2) = (Pago_(0))
                    Pago_(2) = (Pago_(0))
                End If
                Return Pago_
            End With
        Catch XError As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & XError.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime and splits it into exempt and taxable parts under a weekly cap, also
    ''' returning the updated running exempt sum.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()

        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim BaseExento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap is ten days of base for "Q" periods and five otherwise, the same rule
                    ' the caller applies.
                    Dim TopeDoblesExentas As Double = BaseExento * IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim Pago_(4) As Double
                    If Horas > 0 Then


                        ' Hourly wage is a day's salary over eight, doubled; a daily salary of 400
                        ' and 3 hours give 300.
                        Pago_(0) = .SueldoDiario / 8 * 2 * Horas 'PAGO X HRS CONCEPTO

                        ' Workers earning at most the daily minimum wage get the whole double pay
                        ' as exempt, with nothing taxable.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then  'SI EL SUELDO DIRIO ES IGUAL O MENOR AL SALARIO MIN. CALCULA TODO EXENTO
                            Pago_(1) = Pago_(0)
                            Pago_(3) = Pago_(0)
                        Else
                            ' Otherwise half the pay is exempt up to the cap; with a base of 100
                            ' (cap 500), a pay of 300 gives 150 exempt and 150 taxable, while a
                            ' pay of 1200 gives 500 exempt and 700 taxable.
                            If Pago_(0) / 2 <= TopeDoblesExentas Then
                                Pago_(1) = Pago_(0) / 2
                                Pago_(2) = Pago_(0) / 2
                                Pago_(3) = Pago_(0) / 2
                            Else
                                Pago_(1) = TopeDoblesExentas
                                Pago_(2) = Pago_(0) - TopeDoblesExentas
                                Pago_(3) = TopeDoblesExentas
                            End If
                        End If

                        ' The running sum from earlier concepts this week limits the exemption:
                        ' with 400 already accumulated and a cap of 500, a new exempt part of 150
                        ' is cut to 100 and the sum is pinned at the cap.
                        If (AcumEx) + Pago_(3) > TopeDoblesExentas Then
                            Pago_(1) = TopeDoblesExentas - AcumEx
                            If Pago_(1) < 0 Then
                                Pago_(1) = 0
                            End If

                            Pago_(3) = TopeDoblesExentas

                        Else
                            ' When the cap is not exceeded, index 3 becomes the previous running
                            ' sum plus this exempt part.
                            Pago_(3) = (AcumEx) + Pago_(3)
                        End If

                    End If
                    Return Pago_
                End With
            End With
        Catch XError As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & XError.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed double hours with the same exempt and taxable split as ordinary doubles, but
    ''' without applying the running exempt sum.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()

        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim BaseExento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap here is always five days of base, whatever the period category.
                    Dim TopeDoblesExentas As Double = BaseExento * 5
                    Dim Pago_(4) As Double
                    If Horas > 0 Then
                        ' The hourly wage here is a day's salary over seven rather than eight; a
                        ' daily salary of 350 and 2 hours give 350 / 7 * 2 * 2 = 200.
                        Pago_(0) = .SueldoDiario / 7 * 2 * Horas 'PAGO X HRS CONCEPTO
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then  'SI EL SUELDO DIRIO ES IGUAL O MENOR AL SALARIO MIN. CALCULA TODO EXENTO
                            Pago_(1) = Pago_(0)
                            Pago_(3) = Pago_(0)
                        Else
                            ' Half the pay is exempt up to the cap, and index 3 carries only this
                            ' call's exempt amount, not a running sum.
                            If Pago_(0) / 2 <= TopeDoblesExentas Then
                                Pago_(1) = Pago_(0) / 2
                                Pago_(2) = Pago_(0) / 2
                                Pago_(3) = Pago_(0) / 2
                            Else
                                Pago_(1) = TopeDoblesExentas
                                Pago_(2) = Pago_(0) - TopeDoblesExentas
                                Pago_(3) = TopeDoblesExentas
                            End If
                        End If
                    End If
                    Return Pago_
                End With
            End With
        Catch XError As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & XError.Message)
            Exit Function
        End Try
    End Function

End Class
