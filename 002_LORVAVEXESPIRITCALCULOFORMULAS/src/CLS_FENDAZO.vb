' Computes payroll concept amounts for one worker. Each public method reads the capture fields of
' one concept in the shared concept collection: the Capturado flag and the Cap1, Cap2 and Cap3
' values. When nothing is captured, it falls back to figures built from the worker's daily wage
' and from other concepts. It then sets Total, Exento and Gravado, and most of these methods add
' Total into the running PGR1 item. DVIG is shared as a day count: p_01 may overwrite it and p_02
' adds to it, so p_01 has to run first. The overtime method relies on four private helpers, each
' returning an array whose slots 0 to 2 hold the amount, its exempt part and its taxable part.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULE_COMMON
Partial Public Class CLS_FENDAZO : Implements I_FORMULARIO

    ''' <summary>
    ''' Base salary for concept 01. When captured, a nonzero Cap1 is a day count: it becomes the
    ''' DVIG day total and is multiplied by the daily wage. Otherwise a nonzero Cap2 is taken as a
    ''' ready amount, and if both are zero the total is 0. When not captured, the DVIG day count
    ''' already in the collection is paid. Example: DVIG 6 and SueldoDiario 300 give Cap1 = 6 and
    ''' Total = 1800.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Assigning here, rather than adding, replaces any DVIG value already
                            ' present, and p_02 later adds its own days on top of it.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 is filled with the day count so the days paid stay visible next to
                        ' the amount.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If

                    .Item("01").Exento = 0
                    ' Exento is fixed at zero, so the whole salary is taxable, and PGR1 gets the
                    ' full Total.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Errors are only shown to the user and not rethrown. Any totals written before the
            ' failure remain, and the caller continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02 is paid either from captured values or as one sixth of the DVIG day count. The
    ''' days it pays are added back into DVIG, so the value DVIG holds when p_01 finished is the
    ''' base for the fraction. Exento is zero and Gravado equals Total. No amount is added to PGR1
    ''' in this method.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CAP16666666 As Object

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' A captured Cap1 is a day count: it is paid at the daily wage and also
                    ' counted into DVIG. Cap2, or failing that Cap3, is taken as a ready amount,
                    ' and neither of them touches DVIG.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                Else
                    ' The value is held in an Object variable, so the multiplication on the next
                    ' line is resolved at run time.
                    CAP16666666 = mCONCEPTOS.Item("DVIG").Total
                    ' One sixth of the days already in DVIG. Example: DVIG 6 gives Cap1 of about
                    ' 1.0, and with SueldoDiario 300 that gives Total of about 300. DVIG then
                    ' becomes about 7.
                    .Cap1 = CAP16666666 * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1

                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02P. A captured nonzero Cap1 is used as the amount itself, not as days. Otherwise
    ''' the DPXP day total is paid at the daily wage. Example: DPXP 5 and SueldoDiario 300 give
    ''' 1500. The result is fully taxable and is not added to PGR1 here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0

                    End If
                Else
                    ' Cap1 records the DPXP day count that produced the amount.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 03 takes the first nonzero value among Cap1, Cap2 and Cap3 as its total. The
    ''' Capturado flag is not checked here.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    ' If all three capture values are zero, no branch runs and Total keeps
                    ' whatever it held before. That value is still added to PGR1 below.
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 04. When captured, Cap1 is a count multiplied by the unit rate in
    ''' gPARAMS02.CuartosExtras, and Cap2 is an extra amount added on top. Example: Cap1 3 with a
    ''' rate of 50 gives 150, and a Cap2 of 20 makes the total 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    ' Total is reset first so that the addition of Cap2 below starts from zero,
                    ' even when Cap1 is zero.
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2


                End If

                ' This addition also runs when the concept is not captured, in which case it adds
                ' the Total the item already had.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays pending days (concept 05) and records the day count in DPEND. A captured DPEND Cap1
    ''' wins. Otherwise days are derived only for a worker with nothing paid in the previous period
    ''' whose last movement is A or R and falls inside the previous period's dates. The count is the
    ''' number of days from that movement to the start of the current period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                ' DPEND is cleared on every call, so a run that meets none of the conditions
                ' leaves it at 0. Concept 05 keeps its prior Total in that case.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The VB And and Or operators evaluate every operand; none of them is skipped.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                                              And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' Example: a last movement on the 10th and a period starting on the
                            ' 15th give 5 days. With SueldoDiario 300, concept 05 becomes 1500.
                            .Item("DPEND").Total = DateDiff(Microsoft.VisualBasic.DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the current period start would give a
                            ' negative count, so the count is clamped at zero.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                End If



                ' The concept 05 total is added to PGR1 whichever branch ran, including a Total
                ' left over from before this call.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0

                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 06 uses the same first-nonzero rule as concepts 03 and 12 (Cap1, then Cap2, then
    ''' Cap3). Total is left unchanged when all three are zero, and the amount is added to PGR1 as
    ''' fully taxable.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overtime, holiday and rest-day pay. All time-extra records are first summed into one
    ''' aggregate. The first 18 overtime hours are paid as double time with an exempt cap, and any
    ''' hours beyond 18 are paid as triple time. Holiday days go to concepts 17/EX17 and rest days
    ''' to 18/EX18, and the exempt items are finally added to EXEN. A truncated week uses the
    ''' Anteriores fields instead of the current ones. With no records collection, the method
    ''' returns Nothing before touching any concept.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Dim HooraFar() As Double
        Dim HooraFarTriple() As Double
        Dim HooraFarFestivo() As Double
        Dim HooraFarDescanso() As Double

        Dim Monto As Double
        Dim MontoAnterior, MontoTotal As Double
        Dim MontoAnteriorD As Double
        Dim montS As Double
        Dim montD As Double
        Dim montT As Double
        If mCONCEPTOSHrs Is Nothing Then
            Return Nothing
        End If
        Try
            With mCONCEPTOS
                ' Only these totals are reset. 17, 18, EX17, EX18, EXEN, PGR1 and most Cap1
                ' are added to with +=, so calling this twice on the same collection doubles
                ' them.
                .Item("10").Total = 0
                ' EX10 is reset, but Exento on item 10 is not. Exento keeps accumulating with +=,
                ' and Gravado is derived from it.
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                ' The aggregate object acts as an accumulator. Its Total field is borrowed as a
                ' counter of week changes and is reset after use.
                Dim tiempoExtra As New CLS_TIEMPoEXTRA
                For Each i As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With i
                        tiempoExtra.DescansoActuales += .DescansoActuales
                        tiempoExtra.DescansoAnteriores += .DescansoAnteriores
                        tiempoExtra.DescansoTotal += .DescansoTotal

                        tiempoExtra.FestivoActual += .FestivoActual
                        tiempoExtra.FestivoAnteriores += .FestivoAnteriores
                        tiempoExtra.FestivoTotal += .FestivoTotal

                        tiempoExtra.HorasExtraActuales += .HorasExtraActuales
                        tiempoExtra.HorasExtraAnteriores += .HorasExtraAnteriores
                        tiempoExtra.HorasExtraTotales += .HorasExtraTotales

                        tiempoExtra.ClavePeriodo = .ClavePeriodo
                        ' The counter rises each time a record's Semana differs from the previous
                        ' record's Semana. The first record is compared with the Semana the new
                        ' object starts with. Example: weeks 5, 5, 6 produce a rise at the first
                        ' record only if its week differs from that initial value, and always at
                        ' week 6.
                        tiempoExtra.Total += IIf(tiempoExtra.Semana <> .Semana, 1, 0)
                        tiempoExtra.Semana = .Semana
                    End With
                Next


                MontoTotal = 0
                Dim limitePagoSimple As Integer = 18

                ' The multiplier becomes 2 when any week change was counted and 1 otherwise. It is
                ' passed to the helpers as the number of exempt blocks and scales their exempt
                ' limit.
                Dim numHorasExtras As Double = IIf(tiempoExtra.Total > 0, 2, 1)
                tiempoExtra.Total = 0

                If Not tiempoExtra.IsSemanaTrunca Then
                    ' The split is at 18 hours. Example: 22 current hours are paid as 18 double
                    ' hours plus 4 triple hours, unless concept 11 already holds a captured hour
                    ' count, which replaces the 4.
                    If tiempoExtra.HorasExtraActuales > limitePagoSimple Then
                        'si e mayor que 18 (hrs simples) .
                        Monto = limitePagoSimple
                        '###############################################

                        'MONTO PARA DOBLES.
                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, 0, numHorasExtras)

                        ' Cap1 accumulates the double hours, and the array slots map to Total,
                        ' EX10/Exento and PGR1 (amount, exempt part, taxable part). Only the
                        ' taxable part goes to PGR1, here and in the other postings below.
                        .Item("10").Cap1 += Monto
                        .Item("10").Total += HooraFar(0)
                        .Item("EX10").Total += HooraFar(1)
                        .Item("PGR1").Total += HooraFar(2)
                        .Item("10").Exento += HooraFar(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '###############################################
                        '###############################################
                        '###############################################
                        Monto = tiempoExtra.HorasExtraActuales - limitePagoSimple 'Mod de Hrs restantes.
                        ' A nonzero Cap1 on concept 11 is treated as the captured triple-hour
                        ' count and overrides the hours computed from the records.
                        If (.Item("11").Cap1 <> 0) Then Monto = .Item("11").Cap1
                        '###############################################
                        '###############################################
                        '###############################################
                        'MONTO PARA TRIPLE.
                        HooraFarTriple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Monto)

                        ' Writing the hour count back into Cap1 means a later call sees it as a
                        ' captured override.
                        .Item("11").Cap1 = Monto
                        .Item("11").Total += HooraFarTriple(0)
                        .Item("PGR1").Total += HooraFarTriple(2)

                        ' Triple hours have no exempt part here: slot 1 of the triple helper's
                        ' array is never set.
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        'SI es menor que 18
                        Monto = tiempoExtra.HorasExtraActuales
                        ' With 18 hours or fewer, every current hour is paid as double time.
                        ' Triple time is paid only when concept 11 carries a captured hour count.
                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, 0, numHorasExtras)

                        .Item("10").Cap1 += Monto
                        .Item("10").Total += HooraFar(0)
                        .Item("EX10").Total += HooraFar(1)
                        .Item("PGR1").Total += HooraFar(2)
                        .Item("10").Exento += HooraFar(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '###############################################
                        '###############################################
                        '###############################################
                        If .Item("11").Cap1 <> 0 Then
                            Monto = .Item("11").Cap1
                            HooraFarTriple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Monto)

                            .Item("11").Total += HooraFarTriple(0)
                            .Item("PGR1").Total += HooraFarTriple(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        End If


                    End If
                    '*************************************************************************************************
                    '*************************************************************************************************
                    '*************************************************************************************************
                    If .Item("17").Cap2 <> 0 Then
                        Monto = tiempoExtra.FestivoActual
                        ' HooraFar has been assigned by one of the double-time branches above, so
                        ' reading slot 1 here is always possible.
                        HooraFarFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Monto, HooraFar(1), numHorasExtras)
                        ' A captured Cap2 replaces the holiday amount outright. The exempt and
                        ' taxable figures are still computed from the FestivoActual days.
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += HooraFarFestivo(1)
                        .Item("PGR1").Total += HooraFarFestivo(2)
                        .Item("17").Exento += HooraFarFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        Monto = tiempoExtra.FestivoActual
                        HooraFarFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Monto, HooraFar(1), numHorasExtras)
                        .Item("17").Cap1 += Monto
                        .Item("17").Total += HooraFarFestivo(0)
                        .Item("EX17").Total += HooraFarFestivo(1)
                        .Item("PGR1").Total += HooraFarFestivo(2)
                        .Item("17").Exento += HooraFarFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If


                    Monto = tiempoExtra.DescansoActuales
                    ' Rest days are priced after double time and holidays because the exempt
                    ' figures of both are passed in here.
                    HooraFarDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Monto, HooraFar(1) + HooraFarFestivo(1), numHorasExtras)
                    .Item("18").Cap1 += Monto
                    .Item("18").Total += HooraFarDescanso(0)
                    .Item("EX18").Total += HooraFarDescanso(1)
                    .Item("PGR1").Total += HooraFarDescanso(2)
                    .Item("18").Exento += HooraFarDescanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                Else
                    '-----------------------------------------------------------------------------------------------------------
                    'ACUMULADOS.
                    '-----------------------------------------------------------------------------------------------------------

                    If tiempoExtra.HorasExtraAnteriores > limitePagoSimple Then
                        'HORAS EXTRAS
                        Monto = limitePagoSimple
                        ' In the truncated-week branch, each helper is called twice, and the
                        ' second call receives a value taken from the first result. The first
                        ' call's slots are kept in montS, montD and montT, and only the second
                        ' call's array is posted. Unlike the current-week branch, Gravado is not
                        ' recalculated for 10, 17 or 18.
                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, 0, numHorasExtras)
                        montS = HooraFar(0)
                        montD = HooraFar(1)
                        montT = HooraFar(2)

                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, montD, numHorasExtras)
                        .Item("10").Cap1 += Monto
                        .Item("10").Total += HooraFar(0)
                        .Item("EX10").Total += HooraFar(1)
                        .Item("PGR1").Total += HooraFar(2)

                        '********************************************************************************
                        '********************************************************************************
                        Monto = tiempoExtra.HorasExtraAnteriores - limitePagoSimple
                        HooraFarTriple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Monto)

                        MontoTotal = HooraFarTriple(0)
                        montT = HooraFarTriple(1)
                        MontoAnterior = HooraFarTriple(2)


                    Else
                        Monto = tiempoExtra.HorasExtraAnteriores
                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, 0, numHorasExtras)
                        montS = HooraFar(0)
                        montD = HooraFar(1)
                        montT = HooraFar(2)

                        HooraFar = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Monto, montD, numHorasExtras)
                        .Item("10").Cap1 += Monto
                        .Item("10").Total += HooraFar(0)
                        .Item("EX10").Total += HooraFar(1)
                        .Item("PGR1").Total += HooraFar(2)

                    End If

                    '****************************************************************************************
                    '****************************************************************************************
                    If .Item("17").Cap2 <> 0 Then
                        ' As in the current-week branch, a captured Cap2 sets the holiday total
                        ' directly. No holiday helper is called, and HooraFarFestivo keeps no new
                        ' array here.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        Monto = tiempoExtra.FestivoAnteriores
                        HooraFarFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Monto, HooraFar(1), numHorasExtras)
                        montT = HooraFarFestivo(0)
                        MontoAnterior = HooraFarFestivo(1)
                        MontoAnteriorD = HooraFarFestivo(2)

                        HooraFarFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Monto, montT, numHorasExtras)
                        .Item("17").Cap1 += Monto
                        .Item("17").Total += HooraFarFestivo(0)
                        .Item("EX17").Total += HooraFarFestivo(1)
                        .Item("PGR1").Total += HooraFarFestivo(2)
                    End If

                    '****************************************************************************************
                    '****************************************************************************************

                    Monto = tiempoExtra.DescansoAnteriores
                    ' The rest-day price uses the Anteriores day count. Its exempt and taxable
                    ' parts go to EX18 and PGR1 just as in the current-week path.
                    HooraFarDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Monto, HooraFar(1) + HooraFarFestivo(1), numHorasExtras)

                    montT = HooraFarDescanso(0)
                    MontoAnterior = HooraFarDescanso(1)
                    MontoAnteriorD = HooraFarDescanso(2)

                    HooraFarDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Monto, montT, numHorasExtras)
                    '******************************************************************************

                    .Item("18").Cap1 += Monto
                    .Item("18").Total += HooraFarDescanso(0)
                    .Item("EX18").Total += HooraFarDescanso(1)
                    .Item("PGR1").Total += HooraFarDescanso(2)
                End If

                'MONTO EXENTO.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            ' On an error, the message is shown and the method ends. Concept values written up to
            ' that point stay in place.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-time pricing: (SueldoDiario / 8) × 3 per hour, which treats the day as eight hours.
    ''' Example: SueldoDiario 400 and 4 hours give 50 × 3 × 4 = 600. Slot 0 holds the amount and
    ''' slot 2 the same figure as taxable, while slot 1 (exempt) stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal Horas As Double) As Double()

        Dim FAR(3) As Double

        Try
            With mTRABAJADOR
                ' Zero or negative hours leave every slot at 0, so callers add nothing.
                If Horas > 0 Then
                    '##################################################################################

                    FAR(0) = (.SueldoDiario / 8) * 3 * Horas
                    FAR(2) = FAR(0)

                    FAR(2) = FAR(0)
                End If
            End With
            Return FAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-time pricing at (SueldoDiario / 8) × 2 per hour. A worker earning at or below the
    ''' minimum wage gets the whole amount as exempt and a taxable part of 0. Otherwise half the
    ''' amount is exempt, capped at minimum wage × 5 × nExentos, and the rest is taxable. Example:
    ''' wage 400, minimum 200, one block, 18 hours gives 1800 with 900 exempt and 900 taxable. Wage
    ''' 800 gives 3600, with the exempt part capped at 1000 and 2600 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal Horas As Double,
                                ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()

        Dim FAR(3) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        ' The minimum wage is looked up only when there are hours to price, so the
                        ' lookup is skipped for zero hours.
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        Dim monLimite As Double = SalarioMinimo * 5 * nExentos


                        FAR(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            FAR(1) = FAR(0)
                        Else
                            ' Only half of the amount is tested against the cap, so the exempt
                            ' part never exceeds half the amount or the cap.
                            If FAR(0) / 2 <= monLimite Then
                                FAR(1) = FAR(0) / 2
                                FAR(2) = FAR(0) / 2
                            Else
                                FAR(1) = monLimite
                                FAR(2) = FAR(0) - monLimite
                            End If
                        End If
                    End If
                End With
            End With
            Return FAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day pricing follows the same exempt rule as double time, but counts whole days at twice
    ''' the daily wage. Example: wage 400, minimum 200, one block, 1 day gives 800, of which 400 is
    ''' exempt and 400 taxable. The limit uses the nExentos received from the caller.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal Dias As Double,
                               ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()

        Dim FAR(3) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        Dim monLimite As Double = SalarioMinimo * 5 * nExentos

                        ' The day is paid at the full daily wage times two, without the division
                        ' by 8 used for hours.
                        FAR(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            FAR(1) = FAR(0)
                        Else
                            If FAR(0) / 2 <= monLimite Then
                                FAR(1) = FAR(0) / 2
                                FAR(2) = FAR(0) / 2
                            Else
                                FAR(1) = monLimite
                                FAR(2) = FAR(0) - monLimite
                            End If
                        End If
                    End If
                End With
            End With
            Return FAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pricing works like rest-day pricing, but the received nExentos is replaced by the
    ''' day count rounded up. The exempt cap therefore grows with the number of holiday days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal Dias As Double,
                          ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()


        Dim SalarioMinimo As Double
        Dim FAR(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then

                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Rounds a fractional day count up to the next whole day. Example: 1.5
                        ' days gives 2 and 2 days stays 2. The limit then becomes minimum wage × 5
                        ' × 2.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim monLimite As Double = SalarioMinimo * 5 * nExentos

                        'e doble por los 2 dias festivos trabajados
                        FAR(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        '**********************************************************************************************************

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            ' At or below the minimum wage the whole holiday amount is exempt, and
                            ' slot 2 stays 0.
                            FAR(1) = FAR(0)
                        Else
                            If FAR(0) / 2 <= monLimite Then
                                FAR(1) = FAR(0) / 2
                                FAR(2) = FAR(0) / 2
                            Else
                                FAR(1) = monLimite
                                FAR(2) = FAR(0) - monLimite
                            End If
                        End If
                    End If
                End With
            End With
            Return FAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 12 takes the first nonzero capture value among Cap1, Cap2 and Cap3, or keeps its
    ''' previous Total when all are zero. It then adds that total to PGR1 as fully taxable, with
    ''' Exento zero.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' This addition runs even when no capture value was set, so a Total left from
                ' before is counted again into PGR1.
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
End Class
