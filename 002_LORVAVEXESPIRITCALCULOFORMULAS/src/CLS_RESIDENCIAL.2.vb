' Computes payroll perception amounts for one worker in one period by reading captured inputs
' (Cap1, Cap2, Capturado) from concept entries keyed by code and writing back Total, Exento and
' Gravado. Every public routine also adds to the shared entry PGR1, and some add to EXEN, so the
' order in which a caller runs them decides what those running sums hold at any point. The
' overtime routine groups time-extra records by week, splits hours into double and triple, and
' hands each part to private helpers. Those helpers return arrays of total, exempt, taxable and a
' running exempt figure that the caller threads into the next helper call. Exceptions are shown in
' a message box and not rethrown, so a failed concept leaves whatever values were written before
' the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports System.Data.SqlClient
Partial Public Class CLS_RESIDENCIAL
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Results go only into the concept entries; the function declares no return type and returns
    ''' no value. When 07 was not captured, its Total keeps its previous value and is still added to
    ''' PGR1 and split below.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim PER As CLS_PERIODO = mPERIODO
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            With CPTS
                ' Example: Cap1 = 2 days, SueldoDiario = 400, Cap2 = 50 gives Total = 2 * 400 + 50
                ' = 850.
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1 * TRAB.SueldoDiario + .Item("07").Cap2
                End If
                ' Added before Exento and Gravado are set, so PGR1 receives the whole Total. With
                ' Exento fixed at 0, that Total is also the taxable amount.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & Exc.Message)
        End Try


    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            With CPTS
                If .Item("08").Capturado = True Then
                    ' Each captured unit is paid at two daily wages. Example: Cap1 = 1,
                    ' SueldoDiario = 300, Cap2 = 0 gives Total = 600.
                    .Item("08").Total = .Item("08").Cap1 * (TRAB.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & Exc.Message)
        End Try


    End Function


    ''' <summary>
    ''' Clears totals for 10, EX10 and 11. It then adds to 17, 18, EX17, EX18 and PGR1 without
    ''' clearing them first, so their values depend on what ran earlier. A Nothing time-extra
    ''' collection leaves every concept untouched.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            Dim PND_AGUINALDO As Double
            Dim HorasDobles() As Double
            Dim HorasTriples() As Double
            Dim FestivoTrabajados() As Double
            Dim DescansoTrabajados() As Double


            Dim PER As CLS_PERIODO = mPERIODO


            Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim HPE As CLS_TIEMPoEXTRA_COLLECTION
            With CPTS
                ' Resets are needed because the loop below only adds with +=, and a second run
                ' would otherwise double these amounts.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
            End With

            ' Running exempt amount passed as AcumEx to each helper. It carries the exemption
            ' already used by earlier weeks and concepts, so later calls can only claim what
            ' remains under the cap.
            PND_AGUINALDO = 0
            HPE = New CLS_TIEMPoEXTRA_COLLECTION
            Dim s_aux As Integer
            Dim ta As CLS_TIEMPoEXTRA
            ' First pass: consecutive records with the same Semana are merged into one record per
            ' week. Records for one week must arrive next to each other, because only the previous
            ' week number is remembered.
            For Each TALON As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                ' s_aux starts at 0, so the first record always opens a new week unless its Semana
                ' is 0.
                If TALON.Semana <> s_aux Then
                    ta = New CLS_TIEMPoEXTRA
                    ' The week number as text is the key used to find this record again in HPE on
                    ' later iterations.
                    ta.ClaveConcepto = TALON.Semana.ToString
                Else
                    ta = HPE.Item(TALON.Semana.ToString)
                End If
                s_aux = TALON.Semana

                ' Adds the rest-day, holiday and overtime counts (current, previous and total) of
                ' this record into the weekly record.
                With ta
                    .DescansoActuales = .DescansoActuales + TALON.DescansoActuales
                    .DescansoAnteriores = .DescansoAnteriores + TALON.DescansoAnteriores
                    .DescansoTotal = .DescansoTotal + TALON.DescansoTotal

                    .FestivoActual = .FestivoActual + TALON.FestivoActual
                    .FestivoAnteriores = .FestivoAnteriores + TALON.FestivoAnteriores
                    .FestivoTotal = .FestivoTotal + TALON.FestivoTotal

                    .HorasExtraActuales = .HorasExtraActuales + TALON.HorasExtraActuales
                    .HorasExtraAnteriores = .HorasExtraAnteriores + TALON.HorasExtraAnteriores
                    .HorasExtraTotales = .HorasExtraTotales + TALON.HorasExtraTotales
                End With

                ' Period and week are copied from the latest record merged into the week.
                ta.ClavePeriodo = TALON.ClavePeriodo
                ta.Semana = TALON.Semana
                HPE.Add(ta)
                '  parche: se agrega asi nada más 
            Next

            ' Second pass: prices each weekly record. The exempt cap is per week (limite = 1 gives
            ' five minimum wages in the helpers).
            For Each TALON As CLS_TIEMPoEXTRA In HPE

                Dim limite As Double = 1
                ' At most 9 hours a week are paid as double. Any hours above that are paid as
                ' triple.
                Dim limite_tr As Integer = 9 * limite

                ' Example: 12 current overtime hours give 9 double hours here and 12 - 9 = 3
                ' triple hours on the next line. With 7 hours, there are 7 double and 0 triple.
                TALON.HorasExtraDobles += IIf(TALON.HorasExtraActuales >= limite_tr, limite_tr, TALON.HorasExtraActuales)
                TALON.HorasExtraTriples += IIf(TALON.HorasExtraActuales >= limite_tr, (TALON.HorasExtraActuales - limite_tr), 0)

                With CPTS
                    If ta.IsSemanaTrunca = False Then

                        ' nExentos = 1 makes the helper's cap SM * 5. PND_AGUINALDO goes in as the
                        ' exemption already used.
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TALON.HorasExtraDobles, 0, CInt(limite), PND_AGUINALDO)
                        .Item("10").Cap1 += TALON.HorasExtraDobles
                        ' Index 0 is the full double-hour pay and index 1 is the exempt share,
                        ' kept both in EX10 and in the 10 entry itself.
                        .Item("10").Total += HorasDobles(0)
                        .Item("EX10").Total += HorasDobles(1)
                        ' Only the taxable part (index 2) goes into PGR1. When the daily wage is
                        ' at or below the minimum wage, index 2 stays 0 and the whole amount
                        ' counts as exempt until the accumulated cap is reached.
                        .Item("PGR1").Total += HorasDobles(2)
                        .Item("10").Exento += HorasDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        ' Only when hours were paid does the running exempt figure advance, to the
                        ' helper's index 3. Otherwise a zero-filled result would reset it to 0.
                        If TALON.HorasExtraDobles > 0 Then PND_AGUINALDO = HorasDobles(3)

                        ' Triple hours get no exemption: the helper fills only the total and
                        ' taxable slots, so Exento for 11 is 0.
                        HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TALON.HorasExtraTriples)
                        .Item("11").Cap1 += TALON.HorasExtraTriples
                        .Item("11").Total += HorasTriples(0)
                        ' Index 2 equals index 0 for triple hours, so the full triple pay goes
                        ' into PGR1.
                        .Item("PGR1").Total += HorasTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' The helper replaces the passed limite with the rounded-up day count, so
                        ' the holiday cap grows with the number of days.
                        FestivoTrabajados = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TALON.FestivoActual, 0, limite, PND_AGUINALDO)
                        .Item("17").Cap1 += TALON.FestivoActual
                        .Item("17").Total += FestivoTrabajados(0)
                        .Item("EX17").Total += FestivoTrabajados(1)
                        .Item("PGR1").Total += FestivoTrabajados(2)
                        .Item("17").Exento += FestivoTrabajados(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        ' Index 3 is the running exempt figure after this concept. The rest-day
                        ' call below receives it, so holiday and rest-day pay share one cap.
                        If TALON.FestivoActual > 0 Then PND_AGUINALDO = FestivoTrabajados(3)


                        ' Passing limite = 1 fixes the rest-day cap at SM * 5 whatever the number
                        ' of days.
                        DescansoTrabajados = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TALON.DescansoActuales, 0, limite, PND_AGUINALDO)
                        .Item("18").Cap1 += TALON.DescansoActuales
                        .Item("18").Total += DescansoTrabajados(0)
                        .Item("EX18").Total += DescansoTrabajados(1)
                        .Item("PGR1").Total += DescansoTrabajados(2)
                        .Item("18").Exento += DescansoTrabajados(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        If TALON.DescansoActuales > 0 Then PND_AGUINALDO = DescansoTrabajados(3)
                    End If

                End With

            Next

            ' EXEN gets the exempt totals collected across all weeks. Triple hours add nothing
            ' because they have no exempt part.
            With CPTS
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch Exc As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & Exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns a 4-slot array: 0 = pay at three times the hourly rate (daily wage / 8), 2 =
    ''' taxable, equal to the whole pay. Slots 1 and 3 stay 0. With 0 or fewer hours all slots are
    ''' 0. On an exception the message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim rETORNO(3) As Double
        Try


            With mTRABAJADOR
                If Horas > 0 Then
                    ' Example: SueldoDiario = 400, 3 hours gives 400 / 8 * 3 * 3 = 450.
                    rETORNO(0) = .SueldoDiario / 8 * 3 * Horas
                    'Dirty Hack 8/10/2010
                    rETORNO(2) = rETORNO(0)
                    rETORNO(2) = rETORNO(0)

                End If


            End With

            Return rETORNO
        Catch Exc As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & Exc.Message)

        End Try
    End Function

    ''' <summary>
    ''' Returns slots 0 = total pay, 1 = exempt, 2 = taxable, 3 = running exempt after this call.
    ''' The extra slot 4 stays 0. MontoAnterior is not read. With 0 or fewer hours every slot is 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal Horas As Double _
                                                    , ByVal MontoAnterior As Double _
                                                    , ByVal nExentos As Integer _
                                                    , ByVal AcumEx As Double _
                                                    ) As Double()
        Dim rETORNO(4) As Double

        Try
            Dim SM As Double
            Dim MontoExento As Double
            With mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    ' The minimum wage comes from GetSalarioMinimo_ for this worker and period. It
                    ' sets both the wage threshold and the cap.
                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: SM = 200 and nExentos = 1 give a cap of 1000.
                    MontoExento = (SM * 5 * nExentos)
                    ' Double rate on an 8-hour day. Example: SueldoDiario = 400 and 3 hours give
                    ' 400 / 8 * 2 * 3 = 300.
                    rETORNO(0) = .SueldoDiario / 8 * 2 * Horas

                    ' At or below the minimum wage, the whole pay is provisionally exempt and slot
                    ' 2 stays 0.
                    If .SueldoDiario <= SM Then
                        rETORNO(1) = rETORNO(0)
                        rETORNO(3) = rETORNO(0)
                    Else


                        ' Above the minimum wage, half the pay is exempt up to the cap. Example:
                        ' 300 / 2 = 150 ≤ 1000, so exempt 150, taxable 150 and running exempt 150.
                        If (rETORNO(0) / 2) <= MontoExento Then

                            rETORNO(1) = rETORNO(0) / 2
                            rETORNO(2) = rETORNO(0) / 2
                            rETORNO(3) = rETORNO(0) / 2
                        Else
                            ' Example: pay 2400 with cap 1000 gives exempt 1000 and taxable 1400.
                            rETORNO(1) = (MontoExento)
                            rETORNO(2) = rETORNO(0) - MontoExento
                            rETORNO(3) = MontoExento
                        End If
                    End If
                    'end parche

                    If (AcumEx + rETORNO(3) > MontoExento) Then
                        ' si ya no tiene laborales pendiente de entero
                        rETORNO(1) = MontoExento - AcumEx
                        ' The exempt share is trimmed to what remains of the cap after AcumEx and
                        ' never goes negative. Example: cap 1000, AcumEx 900, provisional 150
                        ' gives exempt 100 and taxable pay - 100.
                        If rETORNO(1) < 0 Then
                            rETORNO(1) = 0
                        End If
                        ' Whatever is not exempt becomes taxable, so slots 1 and 2 always add up
                        ' to slot 0 on this path.
                        rETORNO(2) = rETORNO(0) - rETORNO(1)
                        ' Once the cap is reached, the running figure is pinned at the cap, so
                        ' later calls get no further exemption.
                        rETORNO(3) = MontoExento
                    Else
                        ' si tiene laborales pendiente de entero
                        rETORNO(3) = AcumEx + rETORNO(3)
                    End If
                End If
            End With

            Return rETORNO
        Catch Exc As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & Exc.Message)

        End Try

    End Function
    ''' <summary>
    ''' Same slot layout and capping rules as the double-hour helper, but paid per day: each day
    ''' pays two daily wages. MontoAnterior is not read. The cap is SM * 5 * nExentos as passed in.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        'SUB-DESCANSO-TRABAJADO
        Dim rETORNO(4) As Double

        Try
            Dim SM As Double
            Dim MontoExento As Double
            With mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' With nExentos = 1 from the overtime routine, the cap is five minimum wages
                    ' per week.
                    MontoExento = (SM * 5 * nExentos)
                    ' Example: SueldoDiario = 400, 1 day gives 800. With SM = 200, half is 400 ≤
                    ' 1000, so 400 is exempt.
                    rETORNO(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SM Then
                        rETORNO(1) = rETORNO(0)
                        rETORNO(3) = rETORNO(0)
                    Else
                        If (rETORNO(0) / 2) <= MontoExento Then
                            rETORNO(1) = rETORNO(0) / 2
                            rETORNO(2) = rETORNO(0) / 2
                            rETORNO(3) = rETORNO(0) / 2
                        Else
                            rETORNO(1) = (MontoExento)
                            rETORNO(2) = rETORNO(0) - MontoExento
                            rETORNO(3) = MontoExento
                        End If
                    End If
                    ' Example: AcumEx 800 and provisional 400 exceed a cap of 1000, so exempt
                    ' becomes 200, taxable 600 and running 1000.
                    If (AcumEx + rETORNO(3) > MontoExento) Then
                        rETORNO(1) = MontoExento - AcumEx
                        If rETORNO(1) < 0 Then
                            rETORNO(1) = 0
                        End If
                        rETORNO(2) = rETORNO(0) - rETORNO(1)
                        rETORNO(3) = MontoExento
                    Else
                        ' Below the cap, the running figure simply grows by this call's exempt
                        ' amount.
                        rETORNO(3) = AcumEx + rETORNO(3)
                    End If

                End If
            End With

            Return rETORNO

        Catch Exc As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & Exc.Message)

        End Try

    End Function
    ''' <summary>
    ''' Same rules as the rest-day helper, except the cap is driven by the day count itself rather
    ''' than the nExentos passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim rETORNO(4) As Double

        Try
            Dim SM As Double
            Dim MontoExento As Double
            With mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds the day count up to whole days. Example: 1.5 days gives 2, so the cap
                    ' is SM * 10. Exactly 2 days also gives 2. Dias goes through Decimal.Truncate,
                    ' so it is converted to Decimal here.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    MontoExento = (SM * 5 * nExentos)
                    ' Two daily wages per day, fractional days included. Example: 1.5 days at 400
                    ' gives 1200.
                    rETORNO(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SM Then
                        rETORNO(1) = rETORNO(0)
                        rETORNO(3) = rETORNO(0)
                    Else
                        If (rETORNO(0) / 2) <= MontoExento Then
                            rETORNO(1) = rETORNO(0) / 2
                            rETORNO(2) = rETORNO(0) / 2
                            rETORNO(3) = rETORNO(0) / 2
                        Else
                            rETORNO(1) = (MontoExento)
                            rETORNO(2) = rETORNO(0) - MontoExento
                            rETORNO(3) = MontoExento
                        End If
                    End If
                    ' The comparison uses the day-based cap, so more days leave more room for
                    ' AcumEx carried from the double hours.
                    If (AcumEx + rETORNO(3) > MontoExento) Then
                        rETORNO(1) = MontoExento - AcumEx
                        If rETORNO(1) < 0 Then
                            rETORNO(1) = 0
                        End If
                        rETORNO(2) = rETORNO(0) - rETORNO(1)
                        rETORNO(3) = MontoExento
                    Else
                        rETORNO(3) = AcumEx + rETORNO(3)
                    End If

                End If
            End With

            Return rETORNO

        Catch Exc As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' Takes Cap1 as a ready amount, not a count of hours. When 10A was not captured, Total keeps
    ''' its previous value.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)




        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            With CPTS
                ' Example: captured Cap1 = 750 gives Total 750, all of it taxable.
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_10A_HorasDobles : " & Exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Cap1 counts days at the daily wage and Cap2 is a fixed amount added on top. All of it is
    ''' taxable.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Try


            With CPTS
                ' When Cap1 is 0, Total is not reset, so the += on Cap2 below builds on whatever
                ' Total already held.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1 * TRAB.SueldoDiario
                End If


                ' Example: Cap1 = 3, SueldoDiario = 400, Cap2 = 100 gives 1300.
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same days-times-wage plus Cap2 rule as 12, applied to concept 13. All of it is taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Try


            With CPTS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1 * TRAB.SueldoDiario
                End If


                .Item("13").Total += .Item("13").Cap2
                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is taken as the taxable part and Cap2 as the exempt part. Both are reported separately
    ''' instead of through a proportion.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            With CPTS
                ' Both start at 0, so an empty capture yields Total 0 and adds nothing to PGR1 or
                ' EXEN.
                Dim Cap2 As New Double()
                Dim Cap1 As New Double()
                'Sumas
                If Not .Item("14").Cap1 = 0 Then
                    Cap1 = .Item("14").Cap1
                End If


                If Not .Item("14").Cap2 = 0 Then
                    Cap2 = .Item("14").Cap2
                End If
                ' Example: Cap1 = 500 and Cap2 = 200 give Total 700, with 500 added to PGR1 and
                ' 200 added to EXEN.
                .Item("14").Total = Cap1 + Cap2
                .Item("PGR1").Total += Cap1
                .Item("EXEN").Total += Cap2


                .Item("14").Exento = Cap2
                .Item("14").Gravado = Cap1
            End With

        Catch Exc As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & Exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Each unit in Cap1 pays two daily wages, plus Cap2. All of it is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            'Sumas
            With CPTS
                ' A captured entry with Cap1 = 0 is forced to 0 before Cap2 is added. Otherwise
                ' Total is recomputed from Cap1.
                If .Item("15").Capturado = True Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Example: Cap1 = 2, SueldoDiario = 300 gives 1200, and Cap2 is then added.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same days-times-wage plus Cap2 rule as 12 and 13, applied to concept 16. All of it is
    ''' taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            'Sumas
            With CPTS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1 * TRAB.SueldoDiario
                End If


                .Item("16").Total += .Item("16").Cap2

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is copied as the amount, whether captured or not, and is fully taxable. Cap2 is
    ''' ignored.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            'Sumas
            With CPTS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same direct copy of Cap1 as 16A, for concept 16B. Fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            'Sumas
            With CPTS
                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes holiday pay from capture rather than from time-extra records. It overwrites both
    ''' 17 and EX17, unlike the overtime routine, which adds to them.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'P_17	FESTIVO	FESTIVO TRABAJADO	0
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim SM As Double
        Dim PER As CLS_PERIODO = mPERIODO
        Try

            ' The minimum wage sets the cap below: five minimum wages for fewer than 2 days, ten
            ' for 2 or more.
            SM = GetSalarioMinimo_(TRAB, PER)
            With CPTS
                'Multiplicaciones
                .Item("17").Total = .Item("17").Cap1 * TRAB.SueldoDiario * 2 + .Item("17").Cap2

                'asignaciones / sumatorias
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Example: Cap1 = 1, SueldoDiario = 400, Cap2 = 0 gives Total 800. Half is 400.
                ' With SM = 60 the cap is 300, so 300 is exempt and 500 taxable.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > SM * 5 Then
                        .Item("17").Exento = SM * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    ' Example: Cap1 = 3, SueldoDiario = 400 gives 2400. Half is 1200. With SM =
                    ' 100 the cap is 1000, so 1000 is exempt.
                    If .Item("17").Total / 2 > SM * 10 Then
                        .Item("17").Exento = SM * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is set, not added to, so it holds only this computation's exempt amount.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & Exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as for holidays, applied to rest days worked (concept 18): two daily wages per
    ''' day plus Cap2, half exempt, capped at five or ten minimum wages.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim SM As Double
        Dim PER As CLS_PERIODO = mPERIODO
        Try

            SM = GetSalarioMinimo_(TRAB, PER)
            With CPTS
                'Multiplicaciones
                .Item("18").Total = .Item("18").Cap1 * TRAB.SueldoDiario * 2 + .Item("18").Cap2

                'asignaciones / sumatorias
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                ' The cap doubles at 2 captured days. Example: 1.9 days still uses SM * 5.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > SM * 5 Then
                        .Item("18").Exento = SM * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > SM * 10 Then
                        .Item("18").Exento = SM * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                ' EX18 is overwritten with this exempt amount. The sum into EXEN is left to
                ' whichever routine collects the EX entries.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With

        Catch Exc As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & Exc.Message)
        End Try

    End Function


#End Region


End Class
