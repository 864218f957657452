Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 01. A captured Cap1 is a day count: it overwrites DVIG and pays those days at
    ''' SueldoDiario, so 15 days at 400 gives 6000. Otherwise a captured Cap2 is taken as the amount
    ''' itself, and a capture with no Cap1 or Cap2 gives 0. Without capture, the first character of
    ''' gPARAMS02.Modo_Operacion decides: "A" pays the DVIG days at the daily rate and "C" pays
    ''' SueldoMensual. Any other character leaves Total as it was, and that value is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                ' Inside this inner With every bare .Item refers to mCONCEPTOS, which is why the
                ' salary fields are reached through mTRABAJADOR by name.
                With mCONCEPTOS
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DVIG is assigned, not added to, so a captured day count becomes the
                            ' base that p_02_SeptimoDia reads and then increases.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Only the first character of the mode string is compared.
                        If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                            ' Cap1 receives the day count so the concept records the days it paid,
                            ' as it does on the captured path.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                        ElseIf Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                            .Item("01").Total = mTRABAJADOR.SueldoMensual
                        End If
                    End If

                    ' Salary is fully taxable: Exento is forced to 0, so Gravado ends equal to
                    ' Total.
                    .Item("01").Exento = 0

                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is increased, not assigned, so it has to be cleared elsewhere before a
                    ' worker is recalculated or the salary would be counted again.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02 and feeds its days back into DVIG, so anything reading DVIG afterwards sees
    ''' these days included.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                XCONCEPTO = .Item("02")
                If XCONCEPTO.Capturado = True Then
                    ' A captured Cap1 is a day count that is added to DVIG and paid at
                    ' SueldoDiario. Cap2, and after it Cap3, are taken as finished amounts that
                    ' leave DVIG untouched.
                    If XCONCEPTO.Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Total + XCONCEPTO.Cap1
                        XCONCEPTO.Total = XCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf XCONCEPTO.Cap2 <> 0 Then
                        XCONCEPTO.Total = XCONCEPTO.Cap2
                    ElseIf XCONCEPTO.Cap3 <> 0 Then
                        XCONCEPTO.Total = XCONCEPTO.Cap3
                    Else
                        XCONCEPTO.Total = 0
                    End If
                Else
                    Dim fff
                    fff = .Item("DVIG").Total
                    ' Without capture, the routine grants one day per six days held in DVIG; the
                    ' factor is marginally above one sixth. For example, DVIG of 6 gives Cap1 of
                    ' about 1 and a Total of about one SueldoDiario, and DVIG then becomes about
                    ' 7.
                    XCONCEPTO.Cap1 = fff * 0.16666666666666674
                    XCONCEPTO.Total = XCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVIG").Total = .Item("DVIG").Total + XCONCEPTO.Cap1
                End If
                ' The whole amount is taxable. Unlike concepts 01, 03, 04, 05 and 06, nothing here
                ' is added to PGR1.
                mCONCEPTOS.Item("02").Exento = 0

                mCONCEPTOS.Item("02").Gravado _
                = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02P. A captured Cap1 is used as the amount itself, and a capture with Cap1 of
    ''' 0 yields 0. Without capture, the routine copies the DPXP day count into Cap1 and pays those
    ''' days at SueldoDiario, so 5 days at 300 gives 1500. The result is fully taxable and is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            XCONCEPTO = mCONCEPTOS.Item("02P")
            If XCONCEPTO.Capturado = True Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                Else
                    XCONCEPTO.Total = 0
                End If
            Else
                XCONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                XCONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            XCONCEPTO.Exento = 0
            XCONCEPTO.Gravado = XCONCEPTO.Total - XCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, without checking Capturado.
    ''' When all three are 0, Total keeps whatever it already held, and that value is still added to
    ''' PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then 'Salida forzada
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays a captured Cap1 count at the rate in gPARAMS02.CuartosExtras, so 3 units at 50 gives
    ''' 150. When the concept is not captured, or Cap1 is 0, Total is left unchanged but is still
    ''' added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days in concept 05 at SueldoDiario and keeps their count in DPEND and 05.Cap1.
    ''' Days come either from a captured DPEND.Cap1 or from the gap between the worker's last
    ''' movement and the start of this period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Only DPEND is cleared. Concept 05 is not cleared, so when neither branch below
                ' sets it, its earlier Total is what gets added to PGR1.
                .Item("DPEND").Total = 0  'para reiniciarr
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Days are derived only when nothing was paid in the previous period and the
                    ' last movement is "A" or "R"; both conditions are evaluated because And does
                    ' not short-circuit.
                    If mTRABAJADOR.PercPeriodoAnt = 0 _
                    And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' The movement date must fall inside the previous period, with both ends
                        ' included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement to
                            ' the first day of this period. A movement on the 10th with a period
                            ' starting on the 16th gives 6 days, which at SueldoDiario 400 pays
                            ' 2400.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                                            mTRABAJADOR.FechaUltimoMov, _
                                                            mPERIODO.FechaInicial)

                            ' A movement dated on or after the period start would give 0 or a
                            ' negative count; the negative case is clamped to 0 so no negative pay
                            ' results.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                End If
                ' Concept 05's amount, whichever path set it, goes into PGR1 as fully taxable pay.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same selection as p_03_BonificacionAnual but for concept 06: the first nonzero capture wins
    ''' and Capturado is ignored. An existing Total is kept when all captures are 0, and it is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then 'Salida forzada
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes double-rate hours (10), triple-rate hours (11), holiday days (17) and rest days
    ''' (18) from the worker's overtime records. Exempt parts go to EX10, EX17 and EX18, taxable
    ''' parts are added to PGR1, and the three exempt totals are added to EXEN at the end. Unlike
    ''' the other public routines it takes four parameters and is Overridable.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Each array receives a helper's result: index 0 holds the total paid, index 1 the exempt
        ' part and index 2 the taxable part.
        Dim SubTotales() As Double, SubTotalesTriples() As Double, SubTotalesFestivo() As Double, SubTotales2() As Double


        ' With no record collection the routine leaves before resetting anything, so the concepts
        ' keep their earlier values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                ' Totals, counts and exemptions are reset because everything below only adds to
                ' them. 11.Cap1 and 17.Cap2 are not reset, since nonzero values there are read
                ' below as forced inputs.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                .Item("10").Cap1 = 0
                .Item("10").Exento = 0
                .Item("17").Total = 0
                .Item("17").Cap1 = 0
                .Item("17").Exento = 0
                .Item("EX17").Total = 0
                .Item("18").Total = 0
                .Item("18").Cap1 = 0
                .Item("18").Exento = 0
                .Item("EX18").Total = 0
                ' All records are folded into one CLS_TIEMPoEXTRA so the rest of the routine works
                ' on the combined hours and days.
                Dim CHorasExtrasAux As New CLS_TIEMPoEXTRA
                Dim bPrimero As Boolean = True
                For Each r As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    With r
                        CHorasExtrasAux.DescansoActuales = CHorasExtrasAux.DescansoActuales + .DescansoActuales
                        CHorasExtrasAux.DescansoAnteriores = CHorasExtrasAux.DescansoAnteriores + .DescansoAnteriores
                        CHorasExtrasAux.DescansoTotal = CHorasExtrasAux.DescansoTotal + .DescansoTotal

                        CHorasExtrasAux.FestivoActual = CHorasExtrasAux.FestivoActual + .FestivoActual
                        CHorasExtrasAux.FestivoAnteriores = CHorasExtrasAux.FestivoAnteriores + .FestivoAnteriores
                        CHorasExtrasAux.FestivoTotal = CHorasExtrasAux.FestivoTotal + .FestivoTotal

                        CHorasExtrasAux.HorasExtraActuales = CHorasExtrasAux.HorasExtraActuales + .HorasExtraActuales
                        CHorasExtrasAux.HorasExtraAnteriores = CHorasExtrasAux.HorasExtraAnteriores + .HorasExtraAnteriores
                        CHorasExtrasAux.HorasExtraTotales = CHorasExtrasAux.HorasExtraTotales + .HorasExtraTotales

                        CHorasExtrasAux.ClavePeriodo = .ClavePeriodo
                        ' Total is borrowed as a counter of Semana changes from one record to the
                        ' next, starting from the first record's Semana. ClavePeriodo and Semana end
                        ' up holding the last record's values.
                        CHorasExtrasAux.Total = CHorasExtrasAux.Total + IIf(Not bPrimero AndAlso CHorasExtrasAux.Semana <> .Semana, 1, 0)
                        CHorasExtrasAux.Semana = .Semana
                        bPrimero = False

                    End With
                Next

                Dim ACUM_IMSS As Double = 0
                ' 18 hours is the double-rate limit; hours beyond it are paid at triple rate.
                Dim BDAHRS_IMS As Integer = 18
                ' A change of Semana anywhere in the records doubles the exemption multiplier. For
                ' example, records for weeks 3, 3 and 4 give one change, so nExentos is 2 and each
                ' helper's exempt cap is doubled.
                Dim nExentos As Double = IIf(CHorasExtrasAux.Total > 0, 2, 1)
                ' Total has finished serving as the week-change counter and is cleared.
                CHorasExtrasAux.Total = 0
                ' IsSemanaTrunca of the merged object decides which fields are paid: those ending
                ' in Actuales or Actual here, or those ending in Anteriores in the Else part.
                If CHorasExtrasAux.IsSemanaTrunca = False Then

                    ' For example, 20 hours gives 18 double and 2 triple, while exactly 18 hours
                    ' stays all double.
                    If CHorasExtrasAux.HorasExtraActuales > BDAHRS_IMS Then
                        'Horas extras actuales y anteriores
                        Dim Horas As Double
                        Horas = BDAHRS_IMS
                        ' Concept 10 receives the full double pay, EX10 and 10.Exento receive the
                        ' exempt part, and PGR1 receives only the taxable part.
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos)

                        .Item("10").Cap1 = .Item("10").Cap1 + Horas
                        .Item("10").Total = .Item("10").Total + SubTotales(0)
                        .Item("EX10").Total = .Item("EX10").Total + SubTotales(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotales(2)
                        .Item("10").Exento = .Item("10").Exento + SubTotales(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Horas = CHorasExtrasAux.HorasExtraActuales - BDAHRS_IMS
                        If .Item("11").Cap1 <> 0 Then Horas = .Item("11").Cap1
                        ' Triple pay has no exempt part, so its whole amount goes to PGR1 and
                        ' 11.Exento stays 0.
                        SubTotalesTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        .Item("11").Cap1 = Horas
                        .Item("11").Total = .Item("11").Total + SubTotalesTriples(0)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotalesTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                    Else
                        Dim Horas As Double
                        Horas = CHorasExtrasAux.HorasExtraActuales
                        ' At 18 hours or fewer, all hours are double, and triple pay comes only
                        ' from a forced 11.Cap1.
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos)
                        .Item("10").Cap1 = .Item("10").Cap1 + Horas
                        .Item("10").Total = .Item("10").Total + SubTotales(0)
                        .Item("EX10").Total = .Item("EX10").Total + SubTotales(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotales(2)
                        .Item("10").Exento = .Item("10").Exento + SubTotales(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        If .Item("11").Cap1 <> 0 Then
                            Horas = .Item("11").Cap1
                            SubTotalesTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Total = .Item("11").Total + SubTotalesTriples(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + SubTotalesTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If

                    'FESTIVO
                    If .Item("17").Cap2 <> 0 Then
                        ' A nonzero 17.Cap2 forces the amount to Cap2 and leaves Cap1 unchanged.
                        ' The exempt part is still computed from the recorded holiday days.
                        Dim Dias As Double
                        Dias = CHorasExtrasAux.FestivoActual

                        SubTotalesFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, SubTotales(1), nExentos)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total = .Item("EX17").Total + SubTotalesFestivo(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotalesFestivo(2)
                        .Item("17").Exento = .Item("17").Exento + SubTotalesFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        Dim Dias As Double
                        Dias = CHorasExtrasAux.FestivoActual

                        ' SUB_FESTIVO_ ignores the nExentos passed here and derives its own
                        ' multiplier from the day count.
                        SubTotalesFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, SubTotales(1), nExentos)
                        .Item("17").Cap1 = .Item("17").Cap1 + Dias
                        .Item("17").Total = .Item("17").Total + SubTotalesFestivo(0)
                        .Item("EX17").Total = .Item("EX17").Total + SubTotalesFestivo(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotalesFestivo(2)
                        .Item("17").Exento = .Item("17").Exento + SubTotalesFestivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If

                    'DESCANSOS
                    Dim DIAS_DES As Double

                    ' Rest days receive the exempt amounts of the hour and holiday steps as
                    ' MontoAnterior.
                    DIAS_DES = CHorasExtrasAux.DescansoActuales
                    SubTotales2 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DIAS_DES, SubTotales(1) + SubTotalesFestivo(1), nExentos)
                    .Item("18").Cap1 = .Item("18").Cap1 + DIAS_DES
                    .Item("18").Total = .Item("18").Total + SubTotales2(0)
                    .Item("EX18").Total = .Item("EX18").Total + SubTotales2(1)
                    .Item("PGR1").Total = .Item("PGR1").Total + SubTotales2(2)
                    .Item("18").Exento = .Item("18").Exento + SubTotales2(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                Else
                    ' The same 18-hour split is applied to the Anteriores hours. Each helper in
                    ' this branch is called twice, the second time with a figure from the first
                    ' call as MontoAnterior, and only the second result is written to the
                    ' concepts.
                    If CHorasExtrasAux.HorasExtraAnteriores > BDAHRS_IMS Then
                        Dim Horas As Double
                        Horas = BDAHRS_IMS
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                                mPERIODO, Horas, 0, nExentos)
                        ACUM_IMSS = SubTotales(0)
                        Dim elm1 As Double = SubTotales(1)
                        Dim elm3 As Double = SubTotales(2)
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                               mPERIODO, Horas, elm1, nExentos)
                        .Item("10").Cap1 = .Item("10").Cap1 + Horas
                        .Item("10").Total = .Item("10").Total + SubTotales(0)
                        .Item("EX10").Total = .Item("EX10").Total + SubTotales(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotales(2)

                        Horas = CHorasExtrasAux.HorasExtraAnteriores - BDAHRS_IMS

                        SubTotalesTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        Dim elm44 As Double = SubTotalesTriples(0)
                        Dim elim2 As Double = SubTotalesTriples(1)
                        Dim elm33 As Double = SubTotalesTriples(2)

                    Else
                        Dim Horas As Double

                        Horas = CHorasExtrasAux.HorasExtraAnteriores
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                                 mPERIODO, Horas, 0, nExentos)
                        Dim elmm1 As Double = SubTotales(0)
                        Dim elmm2 As Double = SubTotales(1)
                        Dim elmm3 As Double = SubTotales(2)
                        SubTotales = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                                 mPERIODO, Horas, elmm2, nExentos)
                        .Item("10").Cap1 = .Item("10").Cap1 + Horas
                        .Item("10").Total = .Item("10").Total + SubTotales(0)
                        .Item("EX10").Total = .Item("EX10").Total + SubTotales(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotales(2)
                    End If
                    'FESTIVO
                    If .Item("17").Cap2 <> 0 Then
                        ' Here a forced Cap2 only sets Total; no holiday helper is called.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        Dim Dias As Double
                        Dias = CHorasExtrasAux.FestivoAnteriores
                        ' The second SUB_FESTIVO_ call receives the first call's total, held in
                        ' ACUM_IMSS, as MontoAnterior.
                        SubTotalesFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, SubTotales(1), nExentos)
                        ACUM_IMSS = SubTotalesFestivo(0)
                        Dim elmm2 As Double = SubTotalesFestivo(1)
                        Dim elmm3 As Double = SubTotalesFestivo(2)
                        SubTotalesFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, ACUM_IMSS, nExentos)

                        .Item("17").Cap1 = .Item("17").Cap1 + Dias
                        .Item("17").Total = .Item("17").Total + SubTotalesFestivo(0)
                        .Item("EX17").Total = .Item("EX17").Total + SubTotalesFestivo(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + SubTotalesFestivo(2)
                    End If

                    'DESCANSOS
                    Dim DIAS_DES As Double

                    DIAS_DES = CHorasExtrasAux.DescansoAnteriores

                    ' The second SUB_DESCANSO_ call receives the first call's total as
                    ' MontoAnterior, and its result is the one booked to concepts 18 and EX18.
                    SubTotales2 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DIAS_DES, SubTotales(1) + SubTotalesFestivo(1), nExentos)
                    ACUM_IMSS = SubTotales2(0)
                    Dim elmd2 As Double = SubTotales2(1)
                    Dim elmd3 As Double = SubTotales2(2)
                    SubTotales2 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DIAS_DES, ACUM_IMSS, nExentos)
                    .Item("18").Cap1 = .Item("18").Cap1 + DIAS_DES
                    .Item("18").Total = .Item("18").Total + SubTotales2(0)
                    .Item("EX18").Total = .Item("EX18").Total + SubTotales2(1)
                    .Item("PGR1").Total = .Item("PGR1").Total + SubTotales2(2)

                End If

                ' EXEN is added to rather than assigned, so it keeps amounts from elsewhere.
                ' Because EX10, EX17 and EX18 were cleared at the start, only this run's exempt
                ' amounts are added.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a four-slot array (index 0 to 3). Slot 0 and slot 2 both hold three times the hourly
    ''' rate SueldoDiario/8 times the hours, and the exempt slot 1 stays 0. For example,
    ''' SueldoDiario 400 and 2 hours give 50 × 3 × 2 = 300. Zero or negative hours return all zeros.
    ''' On an exception the message is shown and the function ends without Return, so the caller
    ''' gets Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal Horas As Double) As Double()
        Dim Subtotales(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Subtotales(0) = (.SueldoDiario / 8) * 3 * Horas
                    Subtotales(2) = Subtotales(0)
                    Subtotales(2) = Subtotales(0)
                End If
            End With

            Return Subtotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Try
        End Try

    End Function
    ''' <summary>
    ''' Pays hours at twice SueldoDiario/8 and splits the amount. A worker at or below
    ''' GetSalarioMinimo_ has everything exempt, and slot 2 stays 0. Otherwise half is exempt, up to
    ''' five minimum wages times nExentos, and the rest is taxable. With a minimum of 200 and
    ''' nExentos 1 the cap is 1000: SueldoDiario 400 for 18 hours gives 1800 (900 exempt, 900
    ''' taxable), and SueldoDiario 800 gives 3600 (1000 exempt, 2600 taxable).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal Horas As Double, _
                                               ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Integer) As Double()
        Dim Subtotales(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Dim SalarioMinimo As Double, MontoExentoExtra As Double

                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos is declared Integer here, so the Double 1 or 2 passed by
                    ' p_10_HORAS_EXTRAS_ is converted on the call.
                    MontoExentoExtra = SalarioMinimo * 5 * nExentos
                    Subtotales(0) = (.SueldoDiario / 8) * 2 * Horas

                    If .SueldoDiario <= SalarioMinimo Then
                        Subtotales(1) = Subtotales(0)
                    Else
                        If Subtotales(0) / 2 <= MontoExentoExtra Then
                            Subtotales(1) = Subtotales(0) / 2
                            Subtotales(2) = Subtotales(0) / 2
                        Else
                            Subtotales(1) = MontoExentoExtra
                            Subtotales(2) = Subtotales(0) - MontoExentoExtra
                        End If
                    End If
                End If
            End With

            Return Subtotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try

    End Function

    ''' <summary>
    ''' Uses the same split as SUB_HORAS_EXTRAS_DOBLES_P_, but on a per-day base of twice
    ''' SueldoDiario for each day. For example, SueldoDiario 300, minimum 200, nExentos 1 and 2 days
    ''' give 1200; half of that, 600, is under the 1000 cap, so 600 is exempt and 600 taxable. Zero
    ''' or negative days return all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) As Double()

        Dim Subtotales(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimo As Double, MontoExento As Double
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoExento = SalarioMinimo * 5 * nExentos

                    Subtotales(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= SalarioMinimo Then
                        Subtotales(1) = Subtotales(0)
                    Else
                        If Subtotales(0) / 2 <= MontoExento Then
                            Subtotales(1) = Subtotales(0) / 2
                            Subtotales(2) = Subtotales(0) / 2
                        Else
                            Subtotales(1) = MontoExento
                            Subtotales(2) = Subtotales(0) - MontoExento
                        End If
                    End If
                End If
            End With

            Return Subtotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try

    End Function

    ''' <summary>
    ''' Pays holiday days at twice SueldoDiario per day, like SUB_DESCANSO_, but replaces the
    ''' caller's nExentos with the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double) As Double()
        Dim Subtotales(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimo As Double, MontoExentoExtra As Double
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up through Decimal.Truncate: 1.5 becomes 2 and 2 stays 2, so
                    ' each started day adds five minimum wages to the cap. For example,
                    ' SueldoDiario 500, minimum 200 and 1.5 days give 1500; half is 750, under the
                    ' 2000 cap, so 750 is exempt and 750 taxable.
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0, _
                                   CDec(Decimal.Truncate(CDec(Dias))) + 1, CDec(Decimal.Truncate(CDec(Dias))))
                    MontoExentoExtra = SalarioMinimo * 5 * nExentos
                    Subtotales(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SalarioMinimo Then
                        Subtotales(1) = Subtotales(0)
                    Else
                        If Subtotales(0) / 2 <= MontoExentoExtra Then
                            Subtotales(1) = Subtotales(0) / 2
                            Subtotales(2) = Subtotales(0) / 2
                        Else
                            Subtotales(1) = MontoExentoExtra
                            Subtotales(2) = Subtotales(0) - MontoExentoExtra
                        End If
                    End If
                End If
            End With

            Return Subtotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_03_BonificacionAnual for concept 12, with a three-parameter signature. The
    ''' first nonzero capture becomes Total, otherwise Total is kept, and the amount is added to
    ''' PGR1 as fully taxable pay.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function


End Class
