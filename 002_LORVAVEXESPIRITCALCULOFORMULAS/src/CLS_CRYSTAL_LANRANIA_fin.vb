' Computes a worker's settlement payroll when employment ends, as a subclass of
' CLS_CRYSTAL_LANRANIA that adds settlement variants of its concept calculations. Every routine
' works on one shared CLS_COLLECTION_CONCEPTOS keyed by concept codes. Each fills a Total from
' entered values (Capturado, Cap1 to Cap3) or from worker, period, balance and settlement data,
' and often splits it into Exento and Gravado. Running sums such as PGR1, PGR2, PGR3, EXEN, EX44
' and DEDU are built with += by several routines, so call order matters, and
' ProcesarCalculoFiniquito fixes that order. Each routine catches its own exceptions and shows a
' message box, leaving its concepts partly updated while later steps continue.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DATOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


Partial Public Class CLS_CRYSTAL_LANRANIA_fin
    Inherits CLS_CRYSTAL_LANRANIA

    Private OPERACION As String

    ''' <summary>
    ''' Fills overtime concepts 10 and 11 and the captured concepts 17 and 18, with exempt parts
    ''' EX10, EX17 and EX18 that share one cap, then adds those exempt parts to EXEN. Concept 10 is
    ''' computed first, 17 reads EX10, and 18 reads both EX10 and EX17, so the three exemptions are
    ''' drawn from the same limit in that order. Taxable parts go to PGR1, and concept 11 is
    ''' entirely taxable.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mCONCEPTOsHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO


                ' Totals for 10, 11 and EX10 are zeroed so that a repeated run, or a concept that
                ' is not captured, starts from 0 instead of keeping an earlier value; EX10 in
                ' particular is read by the 17 and 18 branches below.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Multiplier for the exemption cap, taken from Cap1 of concept 10 even for the 17
                ' and 18 caps. Cap1 below 9 gives 1 and anything else, including 9 or more, gives
                ' 2. For example, Cap1 = 6 gives a cap of five minimum wages and Cap1 = 12 gives
                ' ten.
                Dim dias As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then
                    Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' With a minimum wage of 200 and dias = 1 the cap is 200 × 5 × 1 = 1000; with
                    ' dias = 2 it is 2000.
                    Dim dLimiteHE10 As Double = dVSalarioMinimo * 5 * dias
                    If Not .Item("10").Cap1 = 0 Then

                        ' Each Cap1 unit is priced at double one eighth of the daily wage, so
                        ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300. When Cap1 is 0,
                        ' Cap2 is taken as the amount, as entered.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' A worker whose daily wage is at or below the minimum wage gets the whole
                    ' amount exempt, regardless of the cap, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= dVSalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the total is exempt up to the cap and the rest is added
                        ' to PGR1. With Total 300 the half is 150, within a cap of 1000, so EX10 =
                        ' 150 and PGR1 grows by 150. With Total 3000 the half, 1500, exceeds 1000,
                        ' so EX10 = 1000 and PGR1 grows by 2000.
                        If .Item("10").Total / 2 <= dLimiteHE10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dLimiteHE10
                            .Item("PGR1").Total += (.Item("10").Total - dLimiteHE10)


                            .Item("10").Exento = dLimiteHE10
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If

                    End If

                End If

                ' Concept 11 prices each Cap1 unit at three eighths of the daily wage (400 / 8 × 3
                ' × 2 = 300 for Cap1 = 2). It is always fully taxable, so its whole total goes to
                ' PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 is priced at twice the full daily wage per Cap1 unit, not an eighth,
                ' with Cap2 as a direct amount when Cap1 is 0. Its cap is the same figure as for
                ' concept 10 because it uses the same dias.
                If .Item("17").Capturado Then
                    'CALCULO DE LA HorasEXTRAS DOBLES
                    Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim dLimiteHE17 As Double = dVSalarioMinimo * 5 * dias
                    If Not .Item("17").Cap1 = 0 Then

                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If mTRABAJADOR.SueldoDiario <= dVSalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test adds EX10 so that the exemptions of 10 and 17 together stay
                        ' within the one cap.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= dLimiteHE17 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2

                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' Example with cap 1000, EX10 = 600 and a 17 total of 1200: half is
                            ' 600, and 600 + 600 exceeds 1000, so EX17 = 1000 − 600 = 400 and PGR1
                            ' grows by 1200 − 400 = 800.
                            .Item("EX17").Total = dLimiteHE17 - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)


                            .Item("17").Exento = dLimiteHE17 - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If

                    End If

                End If

                ' Concept 18 follows the 17 pattern with the same pricing and cap, but the
                ' remaining room is the cap less both EX10 and EX17. EX17 is written only by the
                ' 17 branch, so when 17 is not captured this reads whatever EX17 already holds in
                ' the collection.
                If .Item("18").Capturado Then
                    'CALCULO DE LA HorasEXTRAS TRIPLES
                    Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim dLimiteHE18 As Double = dVSalarioMinimo * 5 * dias
                    If Not .Item("18").Cap1 = 0 Then

                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTRABAJADOR.SueldoDiario <= dVSalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= dLimiteHE18 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            ' Example with cap 1000, EX10 = 400, EX17 = 300 and an 18 total of
                            ' 800: half is 400, and 400 + 700 exceeds 1000, so EX18 = 1000 − 400 −
                            ' 300 = 300 and PGR1 grows by 500.
                            .Item("EX18").Total = dLimiteHE18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)


                            .Item("18").Exento = dLimiteHE18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                    End If

                End If

                ' EXEN is accumulated with += here and in other routines, so it holds the sum of
                ' every exempt piece added during the run.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total


            End With

        Catch ex As Exception
            ' The message box reports the failure and the function then returns normally, so the
            ' caller proceeds with whatever totals were written before the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the Sunday premium 19 and its exempt part EX19. Cap3 is a direct amount, Cap2 a
    ''' count priced at daily wage × PrimaDominical, and Cap1 the same pricing after exclusion
    ''' checks. In every branch the exemption is the minimum wage times a count, the excess goes to
    ''' PGR1, and EX19 is then added to EXEN.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                     )
        Try
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO

            With mCONCEPTOS

                Dim DVigentes As Double = .Item("DVIG").Total - .Item("DAUS").Total


                ' The branch runs when any Cap is nonzero or the concept is captured. Cap3 takes
                ' precedence over Cap2, and Cap2 over Cap1.
                If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or Not .Item("19").Cap3 = 0 Or .Item("19").Capturado Then

                    If Not .Item("19").Cap3 = 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' With Cap3 the exemption limit is still the minimum wage times Cap2. So
                        ' Cap3 = 500 with Cap2 = 0 gives a limit of 0, EX19 = 0 and all 500 to
                        ' PGR1. With minimum wage 200, Cap2 = 2 and Cap3 = 500, EX19 = 400 and
                        ' PGR1 grows by 100.
                        If .Item("19").Total > dVSalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = dVSalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - dVSalarioMinimo * .Item("19").Cap2)

                            .Item("19").Exento = dVSalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total

                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If Not .Item("19").Cap2 = 0 Then
                            ' Example: SueldoDiario 400, Cap2 = 2 and a PrimaDominical factor of
                            ' 0.25 give 2 × 400 × 0.25 = 200. Against a limit of 200 × 2 = 400 it
                            ' is fully exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            If .Item("19").Total > dVSalarioMinimo * .Item("19").Cap2 Then
                                .Item("EX19").Total = dVSalarioMinimo * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - dVSalarioMinimo * .Item("19").Cap2)

                                .Item("19").Exento = dVSalarioMinimo * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total

                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If Not .Item("19").Cap1 = 0 Then
                                ' InStr tests whether the worker's trimmed type, department or
                                ' position appears anywhere inside the matching parameter string,
                                ' so a key contained in a longer listed key also matches. A match,
                                ' or a Sunday rest day, leaves through Exit Function, which also
                                ' skips the EXEN addition at the end.
                                If Not InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) = 0 Then
                                    Exit Function
                                End If
                                If Not InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) = 0 Then
                                    Exit Function
                                End If
                                If Not InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) = 0 Then
                                    Exit Function
                                End If

                                ' Only the Cap1 path checks rest days and exclusion lists; Cap2
                                ' and Cap3 entries are paid regardless.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim dVSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > dVSalarioMinimo * .Item("19").Cap1 Then
                                    .Item("EX19").Total = dVSalarioMinimo * .Item("19").Cap1
                                    .Item("PGR1").Total += (.Item("19").Total - dVSalarioMinimo * .Item("19").Cap1)

                                    .Item("19").Exento = dVSalarioMinimo * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                Else
                                    .Item("EX19").Total = .Item("19").Total

                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If

                        End If
                    End If
                End If
                ' Runs on every path that does not exit early. When no branch above wrote EX19,
                ' whatever value it already held is added.
                .Item("EXEN").Total += .Item("EX19").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes proportional vacation pay 20A, fully taxable in every branch. Entered values take
    ''' priority. Otherwise a "F09" settlement takes days from a factor table, and any other
    ''' settlement accrues days from the last anniversary to the leaving date. The day count is then
    ''' stored in DVACF. When concept 21 has no Cap3 and is not captured, the count is also copied
    ''' into 21's Cap1 and 21 is marked captured, which steers p_21_PRIMA_VACACIONAL_FIN_ to its
    ''' captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mFINIQUITO As CLS_FINIQUITO) ' DE LOS TIPOS DE nomina q tiene el trabajador

        Dim mTraba As CLS_TRABAJADORc = mTRABAJADOR
        Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            With mConcepto

                Dim mDiasVaca As Double
                Dim mPrimaVacaciones As Double
                Dim mPrimaMonto As Double

                ' A captured 20A is priced as Cap1 days × daily wage, or taken from Cap2 as is.
                ' This branch does not add to PGR1, unlike the computed non-"F09" branch.
                If .Item("20A").Capturado Then
                    If Not .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTraba.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
#Region "FINIQUITO F01 Y F03 PROPORCIONAL DE VACACIONES AUN NO TOMADAS"
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim mApoyoDias As Integer
                        Dim mFechaAnive As Date
                        Dim mDiasAcumulados As Double
                        ' CALCULAMOS SUS DIAS VACACIONES PROPORCIONAL A LA FECHA DE BAJA.
                        mDiasAcumulados = 0

                        'BUSCAMOS SU ULTIMO ANIVERSARIO
                        mFechaAnive = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' fnUltimoAniversario gives an anniversary date from the hire date. When
                        ' the leaving date is earlier than that date, the start moves back one
                        ' year so the counted span begins on or before the leaving date.
                        If mFINIQUITO.FechaBaja < mFechaAnive Then
                            mFechaAnive = DateAdd(DateInterval.Year, -1, mFechaAnive)
                        End If


                        'CALCULAMOS LOS DIAS TRANSCURRIDOS
                        mApoyoDias = (DateDiff(DateInterval.Day, mFechaAnive, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1 ' 22JUL2013


                        'CALCULAMOS LA PROPORCION
                        Dim mDiaPeriodo As Double

                        ' Vacation days earned per calendar day. With PrestacionVacaciones 12 and
                        ' a span of 100 days, both ends counted, the worker accrues 12 / 365 × 100
                        ' ≈ 3.29 days.
                        mDiaPeriodo = mTraba.PrestacionVacaciones / 365

                        mDiasVaca = mDiasAcumulados
                        mDiasVaca = mDiasVaca + (mDiaPeriodo * mApoyoDias)

                        'GUARDAMOS LOS RESULTADOS
                        Dim dblMonto As Double
                        Dim dblPrima As Double
                        ' Continuing the example, 3.29 days × a daily wage of 400 ≈ 1315.07, which
                        ' becomes the 20A total and is added to PGR1. Cap1 keeps the fractional
                        ' day count.
                        dblMonto = mDiasVaca * mTraba.SueldoDiario
                        dblPrima = (dblMonto + .Item("20A").Total) * (mTraba.PrestacionPrimaVacacional / 100)
                        .Item("20A").Cap1 = mDiasVaca
                        .Item("20A").Total = dblMonto
                        .Item("PGR1").Total += dblMonto

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Concept 21 is cleared so that the check after this block sees it empty
                        ' and not captured, and reseeds it from the newly computed days unless 21
                        ' has a Cap3.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                    Else
#End Region
#Region "F09 PROPORCIONAL DE VACACIONES AUN NO TOMADAS"
                        'CALCULO ESPECIAL SOLO SI SU CLAVE DE FINIQUITO FUE "F09"
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim intAntig As Integer
                            Dim decDias As Double

                            ' Whole calendar days from hire to leaving, both ends included,
                            ' divided by 365. Assigning the quotient to an Integer rounds it, so
                            ' 700 days (1.92) becomes 2 and the following Truncate leaves it
                            ' unchanged. A result of 0 or less becomes 1.
                            intAntig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            intAntig = intAntig / 365  'obtenemos la antigüedad en años
                            intAntig = Convert.ToInt32(System.Decimal.Truncate(intAntig))  'obtenemos solo la parte entera del decimal
                            intAntig = IIf(intAntig <= 0, 1, intAntig) 'si es 0 le ponemos 1

                            decDias = 0

                            ' The factor table is looked up by company key, the fixed codes "SAE"
                            ' and "SA", and the years. The first row's VACACIONES_DIF gives the
                            ' days, and DBNull gives 0. A Nothing table leaves 0 days. An empty
                            ' table raises on Rows(0), which is caught and leaves 20A as it was.
                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intAntig) 'obtenemos la tabla de factores
                            If Not dt Is Nothing Then
                                Dim row As DataRow = dt.Rows(0)
                                decDias = IIf(Not IsDBNull(row("VACACIONES_DIF")), row("VACACIONES_DIF"), 0) 'obtenemos el dato
                            End If

                            .Item("20A").Cap1 = decDias 'asignamos dias 
                            .Item("20A").Total = decDias * mTraba.SueldoDiario 'sacamos el total del concepto
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
#End Region
                    End If
                End If

                'GUARDAMOS LOS DIAS DE VACACIONES QUE COBRARA EN UNA VARIABLE
                mCONCEPTOS.Item("DVACF").Total = .Item("20A").Cap1
                'ACTUALIZAMOS EL CONCEPTO 21 SOLO SI NO TIENE DIAS CAPTURADOS
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' Only an unused concept 21 is seeded. Cap1 receives the 20A days and
                    ' Capturado is set, so the prima vacacional step prices those days instead of
                    ' computing its own proportion.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Chooses between the captured and proportional helpers for prima vacacional 21, based on
    ''' Capturado or a nonzero Cap3. In ProcesarCalculoFiniquito, p_20A_VacacionesProporcion runs
    ''' just before and marks 21 captured whenever 21 has no Cap3, no capture flag and a zero Cap1;
    ''' its computed non-"F09" branch zeroes Cap1 first. So the proportional helper is reached only
    ''' when 21 arrives on the captured or "F09" path with a nonzero Cap1, no Cap3 and no flag, or
    ''' when p_20A fails before its final block.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With CONCEPTOS

                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then 'CASO PRIMA VACACIONAL CAPTURADA
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else 'CASO PRIMA VACACIONAL PROPORCIONAL
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus 30 and its exempt part EX30. An entered Cap1 or
    ''' Cap2 is taken as an amount. Otherwise a "F09" settlement takes whole days from the factor
    ''' table. Any other settlement accrues days from 1 January of the leaving year, or the hire
    ''' date if later, to the leaving date, less absences. The exemption is capped at 30 minimum
    ''' wages less the EX30 already exempt this year, and the excess goes to PGR2.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mFINIQUITO As CLS_FINIQUITO)
#Region "Variables"

        Dim mConcepto As CLS_COLLECTION_CONCEPTOS
        Dim mCAusensias As DataTable
        Dim mCIncapacidades As DataTable
        Dim mDiasAgui As Double
        Dim mFecha As Date
#End Region

        Try
            mConcepto = mCONCEPTOS

            With mConcepto

                'CAPTURADO DIAS PROPORCIONALES 
                If .Item("30").Capturado Then
                    ' Unlike 20A, a captured Cap1 here is used directly as the amount, not as days
                    ' to be priced at the daily wage.
                    If Not .Item("30").Cap1 = 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf Not .Item("30").Cap2 = 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'ignoramos cuando es F09

                        'CALCULAMOS SU AGUINALDO PROPORCIONAL A LA FECHA DE BAJA
                        'CALCULO DE DIAS AUSENTIMISMO SOLO EN EL PERIODO DE ENERO A DICIEMBRE

                        mFecha = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' Counting starts on 1 January of the year of the leaving date, or on
                        ' the hire date if later.
                        If mFINIQUITO.FechaIngreso >= mFecha Then
                            mFecha = mFINIQUITO.FechaIngreso
                        End If

                        Dim datosAfectado As System.Data.DataRow()
                        Dim diaAfectado As Integer
                        Dim strCondicion As String
                        ' Absences are counted as rows of the worker's absence table whose date
                        ' falls in the window and whose type is F, P, X or S, one row per day.
                        ' Dates are written month first inside # delimiters, as DataTable.Select
                        ' expects. A Nothing table leaves the count at 0.
                        mCAusensias = mTRABAJADOR.GetAusentismos
                        If Not mCAusensias Is Nothing Then


                            strCondicion = "(fecha_ausentismo>=#" & Format(mFecha, "MM/dd/yyyy") & "#) " & _
                                           "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                           "AND (tipo_ausentismo IN ('F','P','X','S'))"

                            datosAfectado = mCAusensias.Select(strCondicion)
                            diaAfectado = datosAfectado.Length

                        End If

                        Dim mDias As Integer

                        ' DateDiff excludes the end date, so the + 1 below counts both ends; when
                        ' the leaving date precedes the start the result is forced to 0. Example:
                        ' 1 January to 31 March gives 89, minus 4 absences is 85, and plus 1 is 86
                        ' days.
                        mDias = DateDiff(DateInterval.Day, mFecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                        mDias -= diaAfectado

                        If mFINIQUITO.FechaBaja >= mFecha Then
                            mDias = mDias + 1
                        Else
                            mDias = 0
                        End If


                        Dim mDiaAguinaldo As Double
                        Dim mMontoAgui As Double

                        ' Bonus days earned per calendar day. With PrestacionAguinaldo 15 and 86
                        ' days, Cap1 = 15 / 365 × 86 ≈ 3.53 days. With a daily wage of 400 the
                        ' total is ≈ 1413.70.
                        mDiaAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365

                        Dim mDiasAguinaldo As Integer

                        mDiasAguinaldo = mDias

                        mMontoAgui = mDiaAguinaldo * mDiasAguinaldo * mTRABAJADOR.SueldoDiario

                        'GUARDAMOS SU AGUINALDO PROPORCIONAL
                        .Item("30").Cap1 = mDiaAguinaldo * mDiasAguinaldo
                        .Item("30").Total = mMontoAgui
                    Else 'BLOQUE DE CODIGO EXCLUSIVO PARA F09
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'AGREGAMOS EL CALCULO ESPECIAL
                            Dim intAntig As Integer
                            Dim intDias As Integer
                            Dim dt As DataTable

                            ' Uses the same seniority rule as the vacation "F09" branch: inclusive
                            ' days / 365, rounded by the Integer assignment, with 0 or less raised
                            ' to 1. AGUINALDO_DIF is also stored in an Integer, so a fractional
                            ' factor is rounded.
                            intAntig = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            intAntig = intAntig / 365  'obtenemos la antigüedad en años
                            intAntig = Convert.ToInt32(System.Decimal.Truncate(intAntig))  'obtenemos solo la parte entera del decimal
                            intAntig = IIf(intAntig <= 0, 1, intAntig) 'si es 0 le ponemos 1

                            intDias = 0

                            dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intAntig) 'obtenemos la tabla de factores
                            If Not dt Is Nothing Then
                                Dim row As DataRow = dt.Rows(0)
                                intDias = IIf(Not IsDBNull(row("AGUINALDO_DIF")), row("AGUINALDO_DIF"), 0) 'obtenemos el dato
                            End If
                            .Item("30").Cap1 = intDias 'asignamos dias 
                            .Item("30").Total = intDias * mTRABAJADOR.SueldoDiario 'sacamos el total del concepto
                        End If
                    End If
                End If

                Dim mExe30 As Double
                ' Remaining annual exemption. With minimum wage 200 the limit is 6000; if 1000 was
                ' already exempt this year, 5000 remain. A negative remainder is floored at 0.
                mExe30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mExe30 = mExe30 - mANUALES.Item("EX30").AcumuladoAnual
                mExe30 = IIf(mExe30 < 0, 0, mExe30)

                ' A total of 1413.70 fits within 5000, so it is fully exempt and adds 0 to PGR2. A
                ' total of 7000 gives EX30 = 5000 and adds 2000 to PGR2.
                If .Item("30").Total > mExe30 Then
                    .Item("EX30").Total = mExe30
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mExe30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes indemnity 32 but not its exempt split, which c_EXENTOS_INDEMNIZACION_ assigns
    ''' afterwards. A captured concept on any settlement other than "F05" uses Cap1 days × daily
    ''' wage, Cap2 or Cap3. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias is used. "F05" always takes the computed path, pricing
    ''' days at the concept's own Cap3 rather than the worker's daily wage. When every source is 0,
    ''' 32 keeps its prior values.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mConcepto As CLS_CONCEPTO

        Dim mCapIncapacidades As DataTable
        Dim mCapausentsimso As DataTable

        Try

            mConcepto = mCONCEPTOS.Item("32")
            If mConcepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then

                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If

            Else 'SI NO ES VOLUNTARIA
                If mFINIQUITO.ClaveFiniquito <> "F05" Then

                    'DEPENDIENDO DEL MONTO PROPORCIONADO SERA LA INDEMMINIZACION PARA CADA CASO
                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        ' Cap1 is derived back as days: an amount of 12000 at a daily wage of 400
                        ' records 30 days.
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario

                        mConcepto.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        ' Months count as 30 days each: 3 months at 400 give Cap1 = 90 and a total
                        ' of 36000.
                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30

                        mConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias

                        mConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias

                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If
                Else
                    ' For "F05" the daily rate comes from Cap3 of concept 32, so it must be
                    ' entered beforehand. With Cap3 = 500 and IndeminizacionDias = 20 the total is
                    ' 10000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mConcepto.Cap3
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30

                        mConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mConcepto.Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias

                        mConcepto.Total = mFINIQUITO.IndeminizacionDias * mConcepto.Cap3

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias

                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mConcepto.Cap3

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 32A, which is always fully taxable here and added to PGR3. A captured concept takes
    ''' Cap1 or Cap2 as an amount. Otherwise it is computed for "F03" settlements and,
    ''' independently, whenever the worker's Antiguedad is 15 or more; the second block overwrites
    ''' the first with the same formula. Exento is set to 0 here, and c_EXENTOS_INDEMNIZACION_ later
    ''' replaces it.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mConcepto As CLS_COLLECTION_CONCEPTOS
        Dim mSalMinimo As Double
        Try
            mConcepto = mCONCEPTOS

            mSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            If mCONCEPTOS.Item("32A").Capturado Then


                If Not mCONCEPTOS.Item("32A").Cap1 = 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf Not mCONCEPTOS.Item("32A").Cap2 = 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
#Region "Nuevo Codigo"
                    Dim dblAntig As Double

                    dblAntig = mFINIQUITO.AntiguedadDias
                    dblAntig = dblAntig / 365
                    ' Years are AntiguedadDias / 365. They move up to the next whole year when the
                    ' fraction is 0.49 or more, and otherwise keep their fraction. 2010 days is
                    ' 5.507 and becomes 6; 2000 days is 5.479 and stays 5.479.
                    If (dblAntig - Convert.ToDouble(System.Decimal.Truncate(dblAntig))) >= 0.49 Then
                        dblAntig = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(dblAntig), 1))
                    Else
                        dblAntig = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 multiplies those years by the worker's Antiguedad expressed in days.
                    ' With 6 years and Antiguedad 5.5, Cap1 = 6 × 2007.5 = 12045, and the total is
                    ' that figure times the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = dblAntig * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
#End Region
                End If

                ' When neither "F03" nor a seniority of 15 applies and nothing is captured, 32A
                ' keeps its prior Total, which is still added to PGR3 below.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Dim dblAntig As Double
                    dblAntig = mFINIQUITO.AntiguedadDias

                    dblAntig = dblAntig / 365

                    If (dblAntig - Convert.ToDouble(System.Decimal.Truncate(dblAntig))) >= 0.49 Then
                        dblAntig = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(dblAntig), 1))
                    Else
                        dblAntig = mFINIQUITO.AntiguedadDias / 365
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = dblAntig * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If



            End If

            ' The whole 32A total is added to PGR3 on every path, including captured ones. Exento
            ' 0 makes Gravado equal the total until c_EXENTOS_INDEMNIZACION_ recomputes both.
            mConcepto.Item("PGR3").Total += mConcepto.Item("32A").Total 'sumamos el total de este concepto a la percepcion gravada
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 32B is taken from Cap1 or Cap2 only when captured; otherwise its prior Total is kept. Either
    ''' way the total is added to PGR2 and recorded as fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'INDEMNIZACION POR RETIRO
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado Then
                If Not mCONCEPTOS.Item("32B").Cap1 = 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf Not mCONCEPTOS.Item("32B").Cap2 = 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If

            oConceptos.Item("PGR2").Total += oConceptos.Item("32B").Total 'ME SIRVE EN NOTU
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with a daily base capped at twice SalarioMinimoZona. A
    ''' captured concept uses Cap1 days at that base, or Cap2 as an amount. Otherwise, for "F03"
    ''' settlements and, independently, for Antiguedad of 15 or more, the total is base ×
    ''' PrimaAntiguedad × whole years, and Cap1 records PrimaAntiguedad. Exento and Gravado are left
    ''' to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'PRIMA DE ANTIGUEDAD 
        Try

            Dim mSManual As Double
            Dim ntz As Boolean
            Dim duAportaIMSS As Double

            mSManual = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado Then

                If Not mCONCEPTOS.Item("33").Cap1 = 0 Then

                    If mTRABAJADOR.SueldoDiario > (mSManual * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSManual * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
#Region "Cambio en Codigo"
                    Dim intAntig As Double
                    intAntig = mFINIQUITO.Antiguedad

                    ' Unlike 32A, the years here are always whole. A fraction of 0.49 or more
                    ' rounds up (7.6 becomes 8) and anything less is truncated (7.3 becomes 7).
                    If (intAntig - Convert.ToDouble(System.Decimal.Truncate(intAntig))) >= 0.49 Then
                        intAntig = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(intAntig), 1))
                    Else
                        intAntig = Convert.ToDouble(System.Decimal.Truncate(intAntig))
                    End If


                    ' Example: SalarioMinimoZona 200 caps the base at 400, so a daily wage of 500
                    ' uses 400. With PrimaAntiguedad 12 and 8 years the total is 400 × 12 × 8 =
                    ' 38400. A wage of 350 would use 350.
                    If mTRABAJADOR.SueldoDiario > (mSManual * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mSManual * 2) * mFINIQUITO.PrimaAntiguedad) * intAntig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * intAntig
                    End If
#End Region
                End If
                ' Repeats the "F03" computation for long seniority, so an "F03" worker with 15 or
                ' more years gets the same result written twice. With neither condition met and
                ' nothing captured, 33 keeps its prior values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim intAntig As Double
                    intAntig = mFINIQUITO.Antiguedad

                    If (intAntig - Convert.ToDouble(System.Decimal.Truncate(intAntig))) >= 0.49 Then
                        intAntig = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(intAntig), 1))
                    Else
                        intAntig = Convert.ToDouble(System.Decimal.Truncate(intAntig))
                    End If


                    If mTRABAJADOR.SueldoDiario > (mSManual * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mSManual * 2) * mFINIQUITO.PrimaAntiguedad) * intAntig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * intAntig
                    End If

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 40B takes Cap1 only when captured, and otherwise keeps its Total. That total is added to
    ''' PGR1 and recorded as fully taxable. When 41C is captured, p_41C_PREMIO_ASISTENCIA_CC_FIN_
    ''' runs later and replaces the 40B total and split with the 41C amount.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mPe As Double
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            If oConceptos.Item("40B").Capturado Then
                oConceptos.Item("40B").Total = oConceptos.Item("40B").Cap1
            End If

            oConceptos.Item("PGR1").Total += oConceptos.Item("40B").Total 'ME SIRVE EN NOTU

            mCONCEPTOS.Item("40B").Exento = 0
            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41A prefers Cap2 over Cap1, the reverse of most captured concepts here, and
    ''' mirrors its total into 53E. The 41A total, whether captured or prior, goes to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oConceptos.Item("41A").Capturado Then

                If Not oConceptos.Item("41A").Cap2 = 0 Then
                    oConceptos.Item("41A").Total = oConceptos.Item("41A").Cap2
                Else
                    oConceptos.Item("41A").Total = oConceptos.Item("41A").Cap1
                End If

                oConceptos.Item("53E").Total = oConceptos.Item("41A").Total

            End If

            oConceptos.Item("PGR1").Total += oConceptos.Item("41A").Total
            mCONCEPTOS.Item("41A").Exento = 0
            mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41C is priced as Cap1 days × daily wage (2 × 400 = 800) and also written into 40B
    ''' with a zero exemption. The 41C total goes to PGR1 in all cases.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos.Item("41C").Capturado Then

                oConceptos.Item("41C").Total = oConceptos.Item("41C").Cap1 * oTrabajador.SueldoDiario
                oConceptos.Item("40B").Total = oConceptos.Item("41C").Total

                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End If


            oConceptos.Item("PGR1").Total += oConceptos.Item("41C").Total 'ME SIRVE EN NOTU

            mCONCEPTOS.Item("41C").Exento = 0
            mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays out the worker savings fund 44, fully exempt, and sets EX44 outright. A captured
    ''' concept uses the first nonzero Cap. Otherwise the payout is balance 54 plus this period's
    ''' concept 42 total, as left by the earlier savings-fund step.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("44")

            If mConcepto.Capturado Then

                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If

                mConcepto.Exento = mConcepto.Total
                mCONCEPTOS.Item("EX44").Total = mConcepto.Exento

            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("54").Saldo
                    mConcepto.Exento = mSALDOS.Item("54").Saldo
                End If

                ' When balance 54 is missing, Total and Exento are not reset, so 42 is added on
                ' top of whatever they already hold.
                mConcepto.Total += mCONCEPTOS.Item("42").Total
                mConcepto.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = mConcepto.Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out the employer savings fund in 44A, entirely exempt, from saldo 54A plus this
    ''' period's 42. It runs after p_44, and in both branches adds its exemption to the EX44
    ''' that p_44 set.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("44A")

            If mConcepto.Capturado Then

                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If

                mConcepto.Exento = mConcepto.Total

            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("54A").Saldo
                    mConcepto.Exento = mSALDOS.Item("54A").Saldo
                End If

                mConcepto.Total += mCONCEPTOS.Item("42").Total
                mConcepto.Exento += mCONCEPTOS.Item("42").Total
            End If
            mCONCEPTOS.Item("EX44").Total += mConcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes food vouchers 45 and their exempt part EX49. Days worked are DVIG + SEPD + DPEND,
    ''' and the exemption limit is the zone minimum wage × 30 / 30 × days. The amount is Cap1 when
    ''' captured. Otherwise it is a per-day share of ValesDespensaSc for worker types beginning with
    ''' "S", or daily wage × days × ValesDespensaCp for others. The taxable excess goes to PGR1 and
    ''' the exempt part to EXEN.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mDVacas As Double
            Dim mDTrabajados As Integer
            Dim mDiasMes As Integer
            Dim mSalMinimo As Double
            Dim mExe As Double
            Dim mValesXmes As Double
            Dim mPerMes As Double
            Dim mCompValesSinDespensa As Double

            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES

            mDVacas = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTrabajador.Clave.Trim, oPeriodo.Ejercicio, oPeriodo.MesAcumula)
            mDVacas += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTrabajador.Clave.Trim, oPeriodo.Ejercicio, oPeriodo.MesAcumula) '14/FEB/2017
            mDiasMes = System.DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            'DIAS TRABAJADOS DEL MES
            mDTrabajados = oConceptos.Item("DVIG").Total

            ' mDTrabajados is an Integer, so any fraction in the summed day totals is rounded on
            ' assignment.
            mDTrabajados = mDTrabajados + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total

            mSalMinimo = gPARAMS02.SalarioMinimoZona
            ' With SalarioMinimoZona 200 and 15 days the limit is 200 × 30 / 30 × 15 = 3000.
            mExe = mSalMinimo * 30
            mExe = mExe / 30 * mDTrabajados
            'MONTO DE VALES X MES
            mValesXmes = 0
            oConceptos.Item("45").Total = mValesXmes

            If oConceptos.Item("45").Capturado Then
                mValesXmes = oConceptos.Item("45").Cap1
            ElseIf Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                mPerMes = gPARAMS02.ValesDespensaSp
                ' For "S" workers the monthly ValesDespensaSc is prorated by the calendar days of
                ' the period's first month: 1000 / 30 × 15 = 500 in a 30-day month.
                mValesXmes = gPARAMS02.ValesDespensaSc / mDiasMes * mDTrabajados
            Else
                mPerMes = gPARAMS02.ValesDespensaCp
                mValesXmes = oTrabajador.SueldoDiario * mDTrabajados * mPerMes
            End If


            oConceptos.Item("45").Total = mValesXmes

            ' With a nonzero Cap2 this block is skipped, so EX49, EXEN and PGR1 receive nothing
            ' from 45.
            If Not mValesXmes = 0 And oConceptos.Item("45").Cap2 = 0 Then
                If mExe > 0 Then
                    If mValesXmes + mAcumulados.Item("45").AcumuladoMensual > mExe Then
                        mValesXmes = mExe
                    End If
                End If



                If mValesXmes - Convert.ToDouble(System.Decimal.Truncate(mValesXmes)) > 0.5 Then
                    mValesXmes = Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(mValesXmes), 1))
                Else
                    mValesXmes = Convert.ToDouble(System.Decimal.Truncate(mValesXmes))
                End If


                ' The exempt part is the full 45 total when it plus the month's accumulated 45
                ' stays within mExe, and otherwise what mExe leaves after the month's earlier
                ' vouchers, never below 0.
                mCompValesSinDespensa = IIf(oConceptos.Item("45").Total + mAcumulados.Item("45").AcumuladoMensual <= mExe, oConceptos.Item("45").Total, Math.Max(0, mExe - mAcumulados.Item("45").AcumuladoMensual))

                ' Example: limit 3000, 1000 already accumulated this month and a 45 total of 2500.
                ' Since 3500 exceeds 3000, EX49 = 2000 and PGR1 grows by 500.
                oConceptos.Item("EX49").Total = mCompValesSinDespensa


                oConceptos.Item("EXEN").Total += oConceptos.Item("EX49").Total
                oConceptos.Item("PGR1").Total += (oConceptos.Item("45").Total - oConceptos.Item("EX49").Total)

                mCONCEPTOS.Item("49").Exento = mCompValesSinDespensa
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes voucher complement 45A, fully taxable and added to PGR1. Total starts at 0, so an
    ''' uncaptured 45A stays 0. A captured concept uses Cap2 as an amount, or else Cap1 per 30 days
    ''' times days worked (DVIG + DVAC + SEPD + DPEND − DAUS + DIASO), capped at the minimum wage ×
    ''' 30 rounded to whole units.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mValesXmes As Double
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mAcumulados As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim mDTrabajados As Double
            Dim mDVacas As Double
            Dim mDiasMes As Double
            Dim mExe As Double
            Dim mFaltas As Double

            oConceptos.Item("45A").Total = 0

            oTrabajador.LoadKardexBasico()

            mDiasMes = System.DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            mDTrabajados = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total
            mDTrabajados = mDTrabajados - oConceptos.Item("DAUS").Total
            mDTrabajados = mDTrabajados + oConceptos.Item("DIASO").Total


            mDVacas = mAcumulados.Item("DVIG").AcumuladoMensual + mAcumulados.Item("DVAC").AcumuladoMensual + mAcumulados.Item("SEPD").AcumuladoMensual + mAcumulados.Item("DPEND").AcumuladoMensual
            mDVacas = mDVacas - mAcumulados.Item("DAUS").AcumuladoMensual
            mDVacas = mDVacas + mAcumulados.Item("DIASO").AcumuladoMensual


            mFaltas = mDTrabajados + mDVacas
            '------------------------------------

            mExe = GetSalarioMinimo_(oTrabajador, oPeriodo)
            mExe = mExe * 30
            mExe = Math.Round(mExe, 0)

            If oConceptos.Item("45A").Capturado Then
                'Complemento Eventual sin usar 05-Marzo-2014
                If Not oConceptos.Item("45A").Cap2 = 0 Then
                    oConceptos.Item("45A").Total = oConceptos.Item("45A").Cap2
                Else

                    ' Example: Cap1 600 and 15 days give 600 / 30 × 15 = 300. With a minimum wage
                    ' of 200 the cap is 6000, so 300 stands.
                    oConceptos.Item("45A").Total = (oConceptos.Item("45A").Cap1 / 30) * mDTrabajados


                    If oConceptos.Item("45A").Total > mExe Then
                        oConceptos.Item("45A").Total = mExe
                    End If
                End If
            Else

            End If

            oConceptos.Item("PGR1").Total += oConceptos.Item("45A").Total

            oConceptos.Item("45A").Exento = 0
            oConceptos.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills 49Y from entered values (first nonzero of Cap1, Cap2, Cap3), or else from the
    ''' savings-box balance 64 when one exists. Otherwise Total keeps its prior value.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            Dim mConcepto As CLS_CONCEPTO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            mConcepto = mCONCEPTOS.Item("49Y")
            oConceptos = mCONCEPTOS

            If mConcepto.Capturado Then
                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If

            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 49Z is set only from entered values (first nonzero of Cap1, Cap2, Cap3). When not captured,
    ''' its Total is left as it was.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mConcepto As CLS_CONCEPTO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS

            mConcepto = mCONCEPTOS.Item("49Z")
            oConceptos = mCONCEPTOS

            If mConcepto.Capturado Then

                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the tax withholding 51 or the credit balance 51A. The base is this period's PGR1
    ''' plus the month's accumulated PGR1, or PGR1's Cap1 when captured. IMP1 comes from the bracket
    ''' row for that base and CRED from another table row's fixed amount, each less what was already
    ''' charged this month. Their difference gives 51 when positive, and otherwise a negative 51A
    ''' prorated by days. ProcesarCalculoFiniquito calls this when ISPTProyectaPeriodo is 1 or 3.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mPercepciones As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mCreditoSubsidio As Double
        Dim mLiquidacion As Double
        Dim mFaltaSubsidio As Double
        Dim mISPTaPagar As Double
        Dim mISPTxRetener As Double
        Dim mPercProyectada As Double
        Dim mDiasLaborProyectada As Double
        Dim mTablaISPT As CLS_TABLAS_IMPUESTOS
        Dim mTablaSUBSIDIO As CLS_TABLAS_IMPUESTOS
        Dim mTablasSIEFORE As CLS_TABLAS_IMPUESTOS
        Dim mMesesRestantes As Integer
        Dim mLimiteInferiorISPT As Double
        Dim mCuotaFijaISPT As Double
        Dim mPctoLimiteExcedenteISPT As Double

        Dim Textado As Double
        Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR



        Try
            oConceptos = mCONCEPTOS

            mMesesRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            ' Days used to prorate a negative result into 51A: worked, vacation, seventh-day and
            ' pending days.
            mDiasLaborProyectada = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total


            If mMesesRestantes <= 0 Then
                mMesesRestantes = 1
            End If

            ' When PGR1 is captured, its Total is overwritten with Cap1 and the monthly
            ' accumulation is not added.
            If oConceptos.Item("PGR1").Capturado Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                mPercepciones = oConceptos.Item("PGR1").Total
            Else
                ' Example: 3000 this period plus 7000 accumulated earlier in the month gives a
                ' base of 10000.
                mPercepciones = oConceptos.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
            End If


            mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepciones)
            mTablaSUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepciones)
            mTablasSIEFORE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepciones)

            'CALCULO DE IMPUESTOS
            'tabla DE ISPT PRINCIPAL
            If oConceptos.Item("IMP1").Capturado Then
                oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
            Else
                mLimiteInferiorISPT = mTablaISPT.LimiteInferior
                mCuotaFijaISPT = mTablaISPT.CuotaFija
                mPctoLimiteExcedenteISPT = (mTablaISPT.Excedente / 100)

                ' Example: base 10000, lower limit 8000, a 20% excess rate and a fixed fee of 500
                ' give 2000 × 0.20 + 500 = 900. With 300 already charged this month, IMP1 = 600.
                Textado = (mPercepciones - mLimiteInferiorISPT) * mPctoLimiteExcedenteISPT + mCuotaFijaISPT
                oConceptos.Item("IMP1").Total = Textado - mANUALES.Item("IMP1").AcumuladoMensual
            End If

            'Credito por concepto de saldo a favor
            If oConceptos.Item("CRED").Capturado Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
            Else
                mCreditoSubsidio = mTablasSIEFORE.CuotaFija
                ' CRED is the fixed fee of the GetTablaImpuestos115 row for the base, less what
                ' was credited this month; a captured CRED uses Cap1.
                oConceptos.Item("CRED").Total = mCreditoSubsidio - mANUALES.Item("CRED").AcumuladoMensual
            End If


            'LIQUIDACION QUE CAUSA EFECTOS VISUALMENTE 
            mLiquidacion = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total


            ' With IMP1 = 600 and CRED = 200, 51 = 400 and 51A = 0. With IMP1 = 100 and CRED =
            ' 250, the result −150 is prorated as −150 / 30 × 15 = −75 into 51A over 15 days.
            If mLiquidacion > 0 Then
                oConceptos.Item("51").Total = mLiquidacion
                oConceptos.Item("51A").Total = 0
            Else
                oConceptos.Item("51").Total = 0
                mLiquidacion = mLiquidacion / 30 * mDiasLaborProyectada
                oConceptos.Item("51A").Total = mLiquidacion 'LIQUIDACION 
            End If

            'IMPRIMIMOS SOLO SI ESTA CAPTURADO MANUALMENTE
            If oConceptos.Item("51").Capturado Then
                oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                oConceptos.Item("51A").Total = 0
            End If

            ' Captured values win over the computation. When both 51 and 51A are captured, 51A is
            ' checked last, so it keeps its Cap1 and 51 ends at 0.
            If oConceptos.Item("51A").Capturado Then
                oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                oConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 53 copies Cap1 when captured. Otherwise it mirrors the 45 total written earlier by
    ''' p_45_ValesDespensa_FIN, with a negative value replaced by 0.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            oConceptos = mCONCEPTOS
            If oConceptos.Item("53").Capturado Then
                oConceptos.Item("53").Total = oConceptos.Item("53").Cap1
            Else
                If oConceptos.Item("45").Total < 0 Then
                    oConceptos.Item("53").Total = 0
                Else
                    oConceptos.Item("53").Total = mCONCEPTOS.Item("45").Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund return 54B. A captured concept uses the first nonzero Cap.
    ''' Otherwise, when balance 54 exists, the total is balance 54 plus balance 54A (0 if missing)
    ''' plus twice this period's 42 total, less the 54B accumulated this year. Example: 5000 + 5000
    ''' + 2 × 200 − 1000 = 9400. Without balance 54, the Total is left as it was.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                              , ByVal mPERIODO As CLS_PERIODO _
                                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mDevFondoAcreedor As Double
        Dim mFondoMensual As Double
        Dim mConcepto As CLS_CONCEPTO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS


        Try
            mFondoMensual = mANUALES.Item("54B").AcumuladoAnual

            mConcepto = mCONCEPTOS.Item("54B")
            oConceptos = mCONCEPTOS
            If mConcepto.Capturado Then
                'copio directamente del archivo
                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else

                If Not mSALDOS.Item("54") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (oConceptos.Item("42").Total * 2) - mFondoMensual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes union dues 58, reset to 0 first so that any case not computed below yields 0. A
    ''' captured concept uses Cap1; otherwise dues are charged only when DVIG is nonzero.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mSMZona As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim mAcumulados As CLS_COLLECTION_CONCEPTOS


        Try
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            mAcumulados = mANUALES
            mSMZona = gPARAMS02.SalarioMinimoZona

            oConceptos.Item("58").Total = 0

            If oConceptos.Item("58").Capturado Then
                oConceptos.Item("58").Total = oConceptos.Item("58").Cap1
            Else
                If Not oConceptos.Item("DVIG").Total = 0 Then 'SI TIENE DIAS TRABAJADOS 

                    ' And binds tighter than Or, and the parentheses make two alternatives. One is
                    ' category "S" with a nonzero CuotaSindicalMonto at a company outside the
                    ' listed keys. The other is company "005" at any branch except "005",
                    ' regardless of category. Either one charges the fixed CuotaSindicalMonto.
                    If (oTrabajador.CategoriaFactor.Trim = "S" And _
                        Not gPARAMS02.CuotaSindicalMonto = 0 And
                        (Not oTrabajador.ClaveCompania.Trim = "001" And
                        Not oTrabajador.ClaveCompania.Trim = "002" And
                        Not oTrabajador.ClaveCompania.Trim = "003" And
                        Not oTrabajador.ClaveCompania.Trim = "004" And
                        Not oTrabajador.ClaveCompania.Trim = "006" And
                        Not oTrabajador.ClaveCompania.Trim = "012" And
                        Not oTrabajador.ClaveCompania.Trim = "009")) Or _
                        (oTrabajador.ClaveCompania.Trim = "005" And Not oTrabajador.ClaveSucursal.Trim = "005") Then
                        oConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf oTrabajador.CategoriaFactor.Trim = "S" Then
                        ' Category "S" workers at company "003" pay 3% of the daily wage per
                        ' payroll day in DNOM: 400 × 0.03 × 15 = 180.
                        If oTrabajador.ClaveCompania.Trim = "003" Then
                            oConceptos.Item("58").Total = oTrabajador.SueldoDiario * 0.03 * oConceptos.Item("DNOM").Total
                        End If

                        ' Company 009 is excluded from the first rule, so it reaches here. The
                        ' charge is twice the fixed amount less 58 already taken this month.
                        If oTrabajador.ClaveCompania.Trim = "009" And oConceptos.Item("DNOM").Total > 0 Then
                            'CROC - Quincenal, descontando lo capturado
                            oConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mAcumulados.Item("58").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Charges 58A only at companies "009" or "012", to category "S" workers with at least one
    ''' payroll day. A captured concept uses Cap1. Otherwise the charge tops the month up to a fixed
    ''' 69: with 40 already charged, 29 is charged. Once 69 or more has been charged, Total is left
    ''' unchanged rather than set to 0.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                               , ByVal mPERIODO As CLS_PERIODO _
                                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim mAcumulados As CLS_COLLECTION_CONCEPTOS

        Try
            oConceptos = mCONCEPTOS
            mAcumulados = mANUALES
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR


            If oTrabajador.ClaveCompania.Trim = "009" Or oTrabajador.ClaveCompania.Trim = "012" Then 'CROC 

                If oTrabajador.CategoriaFactor.Trim = "S" And oConceptos.Item("DNOM").Total >= 1 Then  'SI TIENE DIAS TRABAJADOS 
                    If oConceptos.Item("58A").Capturado Then
                        oConceptos.Item("58A").Total = oConceptos.Item("58A").Cap1
                    Else
                        If mAcumulados.Item("58A").AcumuladoMensual < 69 Then
                            oConceptos.Item("58A").Total = 69 - mAcumulados.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the 58A rule with a monthly amount of 5: with 2 already charged this month the
    ''' charge is 3, and at 5 or more Total is left unchanged.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                               , ByVal mPERIODO As CLS_PERIODO _
                                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim mAcumulados As CLS_COLLECTION_CONCEPTOS

        Try
            oConceptos = mCONCEPTOS
            mAcumulados = mANUALES
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR


            If oTrabajador.ClaveCompania.Trim = "009" Or oTrabajador.ClaveCompania.Trim = "012" Then 'CROC 

                If oTrabajador.CategoriaFactor.Trim = "S" And oConceptos.Item("DNOM").Total >= 1 Then  'SI TIENE DIAS TRABAJADOS 
                    If oConceptos.Item("58B").Capturado Then
                        oConceptos.Item("58B").Total = oConceptos.Item("58B").Cap1
                    Else
                        If mAcumulados.Item("58B").AcumuladoMensual < 5 Then
                            oConceptos.Item("58B").Total = 5 - mAcumulados.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Charges 66 only when concept 56 is nonzero; otherwise 66 is 0. A captured concept uses the
    ''' first nonzero Cap, falling back to Cap1 when all are 0. Otherwise the charge tops the
    ''' two-month period up to PolizaSeguroInfonavit: with 50 as the parameter and 20 already
    ''' charged, 30 is charged, and at or above the parameter the charge is 0.
    ''' ProcesarCalculoFiniquito calls this only when DVIG is positive, after d_56_CreditoInfonavit.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mSMZona As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim mAcumulados As CLS_COLLECTION_CONCEPTOS
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            mAcumulados = mANUALES

            If Not oConceptos.Item("56").Total = 0 Then
                If oConceptos.Item("66").Capturado Then

                    If Not oConceptos.Item("66").Cap1 = 0 Then
                        oConceptos.Item("66").Total = oConceptos.Item("66").Cap1
                    ElseIf Not oConceptos.Item("66").Cap2 = 0 Then
                        oConceptos.Item("66").Total = oConceptos.Item("66").Cap2
                    ElseIf Not oConceptos.Item("66").Cap3 = 0 Then
                        oConceptos.Item("66").Total = oConceptos.Item("66").Cap3
                    Else
                        oConceptos.Item("66").Total = oConceptos.Item("66").Cap1
                    End If

                Else
                    If mAcumulados.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        oConceptos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAcumulados.Item("66").AcumuladoBimestral
                    Else
                        oConceptos.Item("66").Total = 0
                    End If
                End If
            Else
                oConceptos.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' 99 changes only when captured, taking Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            If oConceptos.Item("99").Capturado Then
                oConceptos.Item("99").Total = oConceptos.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CARGAMOS LOS DIAS DE INCAPACIDAD
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mCIncapacidades As DataTable
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDiasIncap As Integer
        Dim days As Integer
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            mPERIODO = mPERIODO

            days = 0
            mDiasIncap = 0
            mDiasIncap = 0


            If oConceptos.Item("DINCAP").Capturado Then
                oConceptos.Item("DINCAP").Total = oConceptos.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicial = mPERIODO.FechaCorteInicial
                    mFechaFinal = mPERIODO.FechaCorteFinal
                Else
                    mFechaInicial = mPERIODO.FechaInicial
                    mFechaFinal = mPERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts from
                ' that date, so days before it are not counted.
                If oTrabajador.FechaUltimoMov >= mFechaInicial And oTrabajador.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = oTrabajador.FechaUltimoMov
                End If

                Dim datosAfectado As System.Data.DataRow()
                Dim diaAfectado As Integer
                Dim strCondicion As String
                mCIncapacidades = oTrabajador.GetAusentismos

                If Not mCIncapacidades Is Nothing Then


                    strCondicion = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) " & _
                                   "AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) " & _
                                   "AND (tipo_ausentismo IN ('I'))"

                    datosAfectado = mCIncapacidades.Select(strCondicion)
                    diaAfectado = datosAfectado.Length

                    mDiasIncap = diaAfectado
                End If

                oConceptos.Item("DINCAP").Total = mDiasIncap

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts unjustified absences DIASF. A captured concept uses Cap1. Otherwise absences are
    ''' counted only when PagoVigencia is "NO": rows of the global gdtFALTAS whose cve146 matches
    ''' the worker's key, capped at 6 for payroll type "1". With any other PagoVigencia, DIASF is
    ''' left unchanged.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CARGAMOS LOS AUSENTISMOS DEL TRABAJADOR DE LA TABLA TEMPORAL KARDEX

        Dim mCFaltas As DataTable
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDFaltas As Integer
        Dim oTrabajador As CLS_TRABAJADORc
        Dim strCondicion As String

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            mPERIODO = mPERIODO
            mDFaltas = 0

            If oConceptos.Item("DIASF").Capturado Then
                oConceptos.Item("DIASF").Total = oConceptos.Item("DIASF").Cap1
            Else

                If (gPARAMS02.PagoVigencia = "NO") Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= mFechaInicial And oTrabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    strCondicion = "(cve146='" & oTrabajador.Clave.Trim & "')"
                    Dim datosAfectado As System.Data.DataRow()
                    datosAfectado = gdtFALTAS.Select(strCondicion)
                    mDFaltas = datosAfectado.Length

                    'CAMBIO PARA LOS OPERATIVOS AGREGANDO EL TIPO DE NOMINA 1
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And mDFaltas > 6 Then
                        mDFaltas = 6
                    End If

                    ' Cap1 receives the count as well, so later reads of DIASF's Cap1 see the
                    ' computed value.
                    oConceptos.Item("DIASF").Cap1 = mDFaltas
                    oConceptos.Item("DIASF").Total = mDFaltas

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets worked days DVIG. A nonzero Cap1 or a captured concept gives Cap1. Otherwise DVIG is
    ''' DiasTrabajados less vacation days DVAC. The exception is PagoConfianza for a worker type
    ''' other than "SA", in a month-end period of at least 15 days with more than 15 days worked,
    ''' where DVIG is 15 − DVAC. Negative results become 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDVig As Integer = 0 'SE CALCULA RESTANDO LOS DIAS VACACIONES,AUSENTISMOS,INCAPACIDADES AL DIAS DEL PERIODO
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS

            If Not oConceptos.Item("DVIG").Cap1 = 0 Or oConceptos.Item("DVIG").Capturado Then
                oConceptos.Item("DVIG").Total = oConceptos.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'SI EL TRABAJADOR ES CONFIANZA Y ES FIN DE MES
                    If Not oTrabajador.TipoTrabajador.Trim = "SA" And oPeriodo.IsMesFin Then
                        'SI NO TIENE VACACIONES DIAS DEL PERIODO MENOS DIAS F INJUSTIFICADAS
                        If oPeriodo.Dias >= 15 And oTrabajador.DiasTrabajados > 15 Then
                            ' Example: a 16-day period, 16 days worked and 3 vacation days give 15
                            ' − 3 = 12 instead of 16 − 3 = 13.
                            oConceptos.Item("DVIG").Total = 15 - oConceptos.Item("DVAC").Total
                        Else
                            oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                        End If

                    Else
                        oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                    End If
                Else
                    oConceptos.Item("DVIG").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                End If

            End If

            If oConceptos.Item("DVIG").Total < 0 Then
                oConceptos.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts absences DAUS of types F, I, O, P, R, S and PE between the period's cut-off dates,
    ''' then subtracts them from DVIG in place, flooring at 0. DVIG must already hold worked days,
    ''' and running this twice would subtract twice.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'RECIBIMOS LOS DIAS DE AUSENTISMOS Y EL NUMERO DE LUNES DEL PERIODO

        Dim mCAusensias As DataTable
        Dim mCIncapacidades As DataTable
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mLunes As Integer
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDAusentismos As Integer
        Dim oTrabajador As CLS_TRABAJADORc
        Dim datosAfectado As System.Data.DataRow()
        Dim strCondicion As String
        Dim intAnio As Integer
        Dim intMes As Integer

        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            mPERIODO = mPERIODO
            '*Factor de acuerdo al periodo de la nomina 
            'Hay que buscar los dias del mes anterior 23/ 22
            intMes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
            intAnio = mPERIODO.FechaCorteFinal.Year.ToString

            If intMes <= 0 Then
                intMes = 12
                intAnio = intAnio - 1
            End If

            mFechaInicial = ("23/" & intMes & "/" & intAnio)
            mFechaFinal = ("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

            '*Debe de descontar las ausencias de acuerdo al mes anterior y actual
            mCAusensias = oTrabajador.GetAusentismos
            If Not mCAusensias Is Nothing Then

                strCondicion = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                               "AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                               "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                datosAfectado = mCAusensias.Select(strCondicion)
                mDAusentismos = datosAfectado.Length

            End If

            oConceptos.Item("DAUS").Total = 0
            oConceptos.Item("DAUS").Total = mDAusentismos
            oConceptos.Item("DVIG").Total -= oConceptos.Item("DAUS").Total

            If oConceptos.Item("DVIG").Total < 0 Then
                oConceptos.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets net pay TOTA = PERC − DEDU rounded to whole units and stores the difference in REDO,
    ''' which is added to DEDU so that PERC − DEDU equals the rounded TOTA. Example: PERC 1000.60
    ''' and DEDU 200 give 800.60, rounded to 801; REDO = −0.40 and DEDU becomes 199.60. Math.Round
    ''' rounds halves to even, so 800.50 becomes 800.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'APLICAMOS EL REDONDEO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mRedondeo As Double
        Dim mTotalRedondeado As Double

        Try
            oConceptos = mCONCEPTOS

            'CALCULAMOS EL PAGO NETO A TRABAJADOR
            oConceptos.Item("TOTA").Total = oConceptos.Item("PERC").Total - oConceptos.Item("DEDU").Total

            'REDONDEAMOS LA NOMINA LIQUIDA AL TRABAJADOR
            mTotalRedondeado = Math.Round(oConceptos.Item("TOTA").Total, 0)
            mRedondeo = oConceptos.Item("TOTA").Total - mTotalRedondeado

            'SE REDONDEA EL MONTO EXACTO PARA EVITAR ERRORES 02ABR2014
            mRedondeo = Math.Round(mRedondeo, 2)

            oConceptos.Item("REDO").Total = mRedondeo
            oConceptos.Item("TOTA").Total = mTotalRedondeado
            oConceptos.Item("DEDU").Total += oConceptos.Item("REDO").Total


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the combined total of 32, 32A and 33 into exempt and taxable parts against one limit:
    ''' SalarioMinimoDf × 90 × Antiguedad rounded to whole years, with halves going to even. It must
    ''' run after the routines that fill those three totals, and it overrides the Exento they set.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mEx32 As Double
            Dim mEx32A As Double
            Dim mEx33 As Double

            Dim mTotalIndemnizacion As Double
            Dim mTotIndemnizacion32 As Double
            Dim mTotIndemnizacion32A As Double
            Dim mTotPrimaAntiguedad As Double

            Dim mExho32 As Double
            Dim mExho32A As Double
            Dim mExho33 As Double
            Dim mExho As Double
            Dim mAntig As Integer
            Dim mSalMinimo As Double

            mAntig = Math.Round(mTRABAJADOR.Antiguedad, 0)
            mSalMinimo = gPARAMS02.SalarioMinimoDf
            mExho = (mSalMinimo * 90) * mAntig

            mTotalIndemnizacion = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            mTotIndemnizacion32 = mCONCEPTOS.Item("32").Total
            mTotIndemnizacion32A = mCONCEPTOS.Item("32A").Total
            mTotPrimaAntiguedad = mCONCEPTOS.Item("33").Total


            mEx32 = 0
            mEx32A = 0
            mEx33 = 0
            If mTotalIndemnizacion > 0 Then ' Diferente de cero


                ' If the combined total fits, all three are fully exempt. Otherwise the limit is
                ' filled in the order 32, 32A, 33. Example: a limit of 200 × 90 × 5 = 90000 with
                ' 32 = 60000, 32A = 40000 and 33 = 20000 gives EX32 = 60000, EX32A = 30000 and
                ' EX33 = 0.
                If mTotalIndemnizacion <= mExho Then 'totalIndemnizacion <= 90 ADF vs finic
                    mEx32 = mTotIndemnizacion32
                    mEx32A = mTotIndemnizacion32A
                    mEx33 = mTotPrimaAntiguedad
                    'exento de la ind normal
                Else


                    If mTotIndemnizacion32 >= mExho Then
                        mEx32 = mExho
                    Else
                        mEx32 = mTotIndemnizacion32
                        If mTotIndemnizacion32A >= (mExho - mEx32) Then
                            mEx32A = mExho - mEx32
                        Else
                            mEx32A = mTotIndemnizacion32A

                            ' Each later concept gets only what the earlier ones left, so 33 is
                            ' exempt only when 32 and 32A together stay under the limit.
                            If mTotPrimaAntiguedad >= (mExho - mEx32 - mEx32A) Then
                                mEx33 = mExho - mEx32 - mEx32A
                            Else
                                mEx33 = mTotPrimaAntiguedad
                            End If
                        End If
                    End If
                End If
            Else
                'no hay indemnizaciones
                mEx32 = 0
                mEx32A = 0
                mEx33 = 0
            End If


            mCONCEPTOS.Item("EX32").Total = mEx32
            mCONCEPTOS.Item("EX32A").Total = mEx32A
            mCONCEPTOS.Item("EX33").Total = mEx33
            mCONCEPTOS.Item("32").Exento = mEx32
            mCONCEPTOS.Item("32A").Exento = mEx32A
            mCONCEPTOS.Item("33").Exento = mEx33

            ' When the combined total is 0 or less, every exemption is 0 and each Gravado equals
            ' its Total.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one worker's settlement calculation in a fixed order over the shared concept
    ''' collection. Day counts come first because the earnings steps read DVIG, DVAC, DAUS and
    ''' similar totals. Earnings then build PGR1, PGR2, PGR3 and EXEN, and indemnity exemptions
    ''' follow the indemnity concepts. Taxes and deductions follow the percepcion totals, and
    ''' provisions and the final PERC and DEDU sums come last. LiqPrestamos is passed only to the
    ''' deductions step.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                  , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                  , ByVal mFINIQUITO As CLS_FINIQUITO _
                  , ByVal LiqPrestamos As Boolean)
        Try

            With Me


                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE
                'despues de buscar faltas injustificadas, buscamos incapacidades
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' solo si tiene capturado en modo manual el numero de dias no pagarle el descanso
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE

                ' Seventh-day pay is computed only for weekly periods whose TipoNomina is not "6".
                If mPERIODO.Categoria.Trim = "SEMANAL" And Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE
                End If


#Region "Trabajador-Finiquitos"
                'SUELDO A PAGAR
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DELTA CRYSTAL BASE

                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) 'DELTA CRYSTAL BASE

                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CRYSTAL BASE
                ' p_20A must precede p_21, because it writes the vacation days into concept 21
                ' that decide which prima vacacional path runs.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE

                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'BONO GERENCIAL
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CRYSTAL BASE


                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DELTA CRYSTAL BASE
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' Runs after p_32, p_32A and p_33 so that it sees their final totals and replaces
                ' the Exento they left.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DELTA CRYSTAL BASE
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DELTA CRYSTAL BASE
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_44 assigns EX44 and p_44A adds to it, so the pair must stay in this order,
                ' after p_42_FondoAhorro, whose concept 42 total both read.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' p_45 fills 45, which d_53_VALES_DESPENSA_FIN later copies into 53.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' External percepciones are applied before PERC, EXEN and PGR1 are summed.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'APLICAR PERCEPCIONES EXTERNAS
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'todos los descuentos
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F") 'APLICAMOS SALDOS

                ' Values 1 and 3 both use the settlement tax routine and 2 uses the base
                ' projection; any other value computes no tax here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The deductions 56 and 66 run only when the worker has worked days.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PROVISIONES
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'siempre se calcula la provision del sar
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' 10MAR2015
                'siempre se calcula la provision de prima vacacional
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' 19MAR2015

                'PERCEPCIONES PARA TODOS
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC and DEDU are recomputed after provisions and deductions, so the final sums
                ' include every concept written above.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PARA COBRANZA DE PRESTAMOS Y NOTAS
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PARA COBRANZA DE EMPLEADOS
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
#End Region
        Catch ex As Exception
            ' Catches whatever escapes a step; an exception here skips every remaining step.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
