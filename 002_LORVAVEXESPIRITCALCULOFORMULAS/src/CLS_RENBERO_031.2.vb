' Computes several payroll perceptions for one worker by reading and writing entries of the shared
' concept collection, keyed by concept code such as "05", "08A" or "10". Each perception takes its
' total from a captured value when Capturado is set, or derives it from worker, period and global
' parameters, and then splits it into Exento and Gravado. Some methods also add into the running
' entries PGR1, PGR2 and EXEN, which these methods only add to and never reset. The overtime
' method first merges time-extra records by week, then prices each week through the private
' helpers, which return arrays of total, exempt, taxed and running-exempt amounts. Errors are
' shown in a message box and not rethrown, so a failure leaves the totals as they stood at that
' point.
Imports LORVAVEX.ESPIRIT.CALCULO.MetodosProcesos

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Declared without a return type and with no Return, so callers receive Nothing; the work is
    ''' done on the concept collection. Example of the derived path: last movement on the 10th and
    ''' period start on the 16th of the same month give 6 days, and with SueldoDiario 300 concept 05
    ''' totals 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a worker who matches none of the branches below
                ' ends with zero and not with a value left in the collection.
                .Item("DPEND").Total = 0.0
                .Item("05").Total = 0.0

                ' A DPEND capture takes priority over a 05 capture; a captured DPEND of zero
                ' leaves both totals at zero and does not fall through to the 05 capture.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0.0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Concept 05 keeps the day count in Cap1 and the amount in Total.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' On this path Cap1 is taken as the amount itself, not as days, and is not
                ' multiplied by the daily wage.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0.0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' Only operation "N" derives the days; any other operation leaves both totals
                    ' at the zero set above.
                    If Operacion.Trim = "N" Then 'Para nuevos
                        ' Applies only when nothing was perceived in the previous period and the
                        ' last movement is "A" or "R"; the movement date must fall inside the
                        ' previous period's date range.
                        If mTRABAJADOR.PercPeriodoAnt = 0.0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' The DayOfYear interval counts calendar days between the two
                                ' dates, so a movement dated after the new period start gives a
                                ' negative count, which the next line turns into zero.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0.0 Then .Item("DPEND").Total = 0.0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0.0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0.0 Then .Item("DPEND").Total = 0.0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    Else 'Para Actualizados
                    End If
                End If
                ' All of concept 05 is taxed.
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 06 is not captured, its Total is neither reset nor computed here, so whatever the
    ''' collection already holds is used; that whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the existing Total is kept; that total is added into PGR1 and is fully
    ''' taxed, so each call adds it into PGR1 again.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as concept 07: the captured or existing total is added into PGR1 and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the gap between a floor of sixteen times a daily reference amount and concept 31's
    ''' total. Example: reference 100 gives a floor of 1600; a 31 total of 1400 gives 200, and a 31
    ''' total of 1700 gives 0. Concept 31 must already hold its total when this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                ' The inner With switches the implicit target to the worker only for this call;
                ' after End With, .Item again refers to the concept collection.
                With mTRABAJADOR
                    Call .LoadKardexBasico()
                End With

                ' Reset first, so an uncaptured concept whose 31 total is zero ends with zero.
                .Item("08A").Total = 0.0

                'update 27112025
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The reference is UMA_Diario when the concept's AplicaUma is "SI" and
                    ' SalarioMinimoDf otherwise; IIf evaluates both reads.
                    Dim referecnciaMinimo As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim pisoEsperado As Double = referecnciaMinimo * 16
                    ' A zero 31 total skips the computation entirely, so no floor payment is made.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = pisoEsperado - .Item("31").Total
                        If .Item("08A").Total < 0.0 Then .Item("08A").Total = 0.0
                    End If
                End If

                ' The amount goes into PGR2, not PGR1, and is fully taxed.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0.0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing; a Nothing record collection exits before any reset, so every concept keeps
    ''' its prior values. Otherwise records are merged per week, then each week's doubles, triples,
    ''' holidays, rest days and fixed hours are priced and their exemptions drawn from one weekly
    ''' budget.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim Concepto As CLS_TIEMPoEXTRA

                        ' Only 10, EX10 and 11 totals are reset here; Cap1, Exento and the totals
                        ' of 17, 18, 10C, EX17 and EX18 are added to with += below, so they build
                        ' on whatever they held before.
                        .Item("10").Total = 0.0
                        .Item("EX10").Total = 0.0

                        .Item("11").Total = 0.0

                        Dim FALTA_x_CUBRIR As Double
                        Dim ACUMULA_EX As Double = 0.0

                        'Essta es para tratar las hras extra en semanas mayores a seis

                        Dim mCONCEPTOSHrsAcumulado As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim ConceptoAUX As CLS_TIEMPoEXTRA

                        Dim SEMANA_ANT As Integer = 0
                        Dim SEMANA_ACT As Integer = 0
                        Dim idx As Integer = 0

                        ' Consecutive records with the same Semana are summed into one accumulator
                        ' keyed by the week number as text; a week that reappears after a
                        ' different week starts a fresh accumulator. Add is called for every
                        ' record, including those whose accumulator was fetched from the
                        ' collection.
                        For Each Concepto In mCONCEPTOSHrs
                            ' idx ends as the count of raw records, not weeks; it is later passed
                            ' to the helpers as nExentos, which the helpers shown here do not
                            ' read.
                            idx += 1
                            ' SEMANA_ANT starts at 0, so the first record always creates an
                            ' accumulator unless its Semana is 0, in which case it takes the
                            ' lookup branch.
                            If Concepto.Semana <> SEMANA_ANT Then
                                ConceptoAUX = New CLS_TIEMPoEXTRA
                                ConceptoAUX.ClaveConcepto = Concepto.Semana.ToString
                            Else
                                'Ve y lee el último acumulador
                                ConceptoAUX = mCONCEPTOSHrsAcumulado.Item(Concepto.Semana.ToString)
                            End If

                            ConceptoAUX.DescansoActuales += Concepto.DescansoActuales
                            ConceptoAUX.DescansoAnteriores += Concepto.DescansoAnteriores
                            ConceptoAUX.DescansoTotal += Concepto.DescansoTotal

                            ConceptoAUX.FestivoActual += Concepto.FestivoActual
                            ConceptoAUX.FestivoAnteriores += Concepto.FestivoAnteriores
                            ConceptoAUX.FestivoTotal += Concepto.FestivoTotal

                            ConceptoAUX.HorasExtraActuales += Concepto.HorasExtraActuales
                            ConceptoAUX.HorasExtraAnteriores += Concepto.HorasExtraAnteriores
                            ConceptoAUX.HorasExtraTotales += Concepto.HorasExtraTotales

                            ConceptoAUX.HorasExtra_fijas += Concepto.HorasExtra_fijas

                            ' Period key and week come from the last record merged into the
                            ' accumulator.
                            ConceptoAUX.ClavePeriodo = Concepto.ClavePeriodo
                            ConceptoAUX.Semana = Concepto.Semana
                            mCONCEPTOSHrsAcumulado.Add(ConceptoAUX)
                            SEMANA_ANT = Concepto.Semana
                        Next

                        ' Reused as the week-change marker for the pricing loop.
                        SEMANA_ANT = 0
                        Dim SumaHoras As Double = 0.0
                        Dim SumaHoras_fijas As Double = 0.0

                        'Loop para calcular horas extras normales y dobles
                        Dim Salario As Double = 0.0
                        ' Reference daily amount chosen by concept 10's Exento_UMA flag; it is
                        ' multiplied by 10 for categories starting with "Q" and by 5 otherwise to
                        ' give each week's exemption budget.
                        Salario = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mFactor As Integer
                        Dim ExentoAcumulado As Double = 0.0

                        For Each Concepto In mCONCEPTOSHrsAcumulado

                            'ojo que son cincuenta y cien
                            mFactor = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            'Salario = Salario diario * cincuenta o cien
                            'Este salario lo usaremos para ver si después de pagar las horas extraordinarias no rebasa la UMA des
                            ExentoAcumulado = Salario * mFactor

                            'Aquí entra sólo cuando cambie de semana 
                            If Concepto.Semana <> SEMANA_ANT Then
                                ' The exemption budget is recomputed on every iteration; since
                                ' weeks are already merged, each iteration is normally a new week
                                ' and SumaHoras restarts here too.
                                SumaHoras = 0.0
                                SumaHoras_fijas = 0.0
                            End If

                            'Factor de conversión
                            Dim HorasDelMes As Double = idx
                            ' Hours up to this limit are paid double and the excess triple.
                            ' Example: 12 actual hours in a non-"Q" category give 9 double and 3
                            ' triple; in a "Q" category they give 12 double and 0 triple.
                            Dim limiteSemanal As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim Dobles As Integer = limiteSemanal
                            'Desglose de horas
                            Concepto.HorasExtraDobles += IIf(Concepto.HorasExtraActuales >= Dobles, Dobles, Concepto.HorasExtraActuales)

                            ' Doubles and triples are added with += onto the accumulator's own
                            ' fields.
                            Concepto.HorasExtraTriples += IIf(Concepto.HorasExtraActuales >= Dobles, Concepto.HorasExtraActuales - Dobles, 0)
                            ' The test reads ConceptoAUX, the last accumulator built by the first
                            ' loop, so its value governs every week in this loop.
                            If Not ConceptoAUX.IsSemanaTrunca Then
                                'Le paso la información de lo ganado 
                                Dim mON1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Concepto.HorasExtraDobles, 0.0, HorasDelMes, SumaHoras, .Item("10").Exento_UMA)

                                ' Cap1 collects hours while Total collects money.
                                .Item("10").Cap1 += Concepto.HorasExtraDobles

                                ' Helper positions: 0 is the full amount, 1 the exempt part, 2 the
                                ' taxed part, 3 the running exempt sum for the week.
                                .Item("10").Total += mON1(0)

                                SumaHoras += mON1(3)
                                'acumulo las horas que he pagado 

                                Dim EX = mON1(1)

                                'Se agrego valor para que en las horas dobles 
                                'No rebasara el  salairo minio o la uma
                                If EX >= ExentoAcumulado Then
                                    ' When the helper's exempt part reaches the remaining budget,
                                    ' only the budget is exempt and the rest of this payment goes
                                    ' to PGR1. Example: budget 500, payment 1200 with 600 exempt,
                                    ' so EX10 gains 500, PGR1 gains 700 and the budget drops to 0.
                                    .Item("EX10").Total += ExentoAcumulado
                                    .Item("10").Exento += ExentoAcumulado
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    .Item("PGR1").Total += mON1(0) - ExentoAcumulado
                                    ExentoAcumulado = 0.0
                                Else
                                    ' Below the budget, the helper's split is kept and the budget
                                    ' shrinks by the exempt part. Example: budget 500 and exempt
                                    ' 300 leave 200 for the later concepts of the week.
                                    .Item("EX10").Total += mON1(1)
                                    .Item("PGR1").Total += mON1(2)

                                    .Item("10").Exento += mON1(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    ExentoAcumulado -= mON1(1)
                                    ExentoAcumulado = IIf(ExentoAcumulado <= 0.0, 0.0, ExentoAcumulado)
                                End If

                                'checar la pactica de legalidad de la discusión en el artículo 84, 89 y 90
                                'Si se tratase de vez esporádica que no suceda más de 4 veces al año
                                'Y que sobre la exedente de lo que no se paga se paguen como horas sencillas
                                'Esto es como se pensaba hacer hasta antes de la campaña de nómina electróncia

                                'Horas extraordinarias tiples

                                Dim mON2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Concepto.HorasExtraTriples)

                                ' Triple hours are fully taxed: position 2 equals the full amount,
                                ' and Exento is set rather than added, so Gravado always equals
                                ' the accumulated total.
                                .Item("11").Cap1 += Concepto.HorasExtraTriples

                                .Item("11").Total += mON2(0)

                                .Item("PGR1").Total += mON2(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Horas extras dominicales (festivos)

                                Dim mON3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Concepto.FestivoActual, 0.0, HorasDelMes, SumaHoras, .Item("17").Exento_UMA)

                                ' Holiday hours go to concept 17, with their own Exento_UMA flag
                                ' passed to the helper.
                                .Item("17").Cap1 += Concepto.FestivoActual
                                .Item("17").Total += mON3(0)

                                SumaHoras += mON3(3)

                                EX = mON3(1)
                                ' 26 de noviembre de 2025
                                'Cuando el dominical rebase lo ganado entonces exento sera igual al exento calculado con cincuenta o cien
                                'Y la porcion restante será gravada
                                ' .Item("17").Total <> 0 >> Que tenga dominicales
                                ' Concepto.FestivoActual > 0 >> Que en el periodo tenga dominicales
                                If EX >= ExentoAcumulado Or ExentoAcumulado > 0.0 And .Item("17").Total <> 0.0 And Concepto.FestivoActual > 0.0 Then
                                    ' And binds tighter than Or, so this block runs when EX
                                    ' reaches the budget, or when budget remains and the week has
                                    ' holidays with a nonzero 17 total. With budget left, the
                                    ' whole position-1 amount becomes exempt and the budget drops
                                    ' to zero whatever its size.
                                    If ExentoAcumulado > 0.0 Then
                                        .Item("EX17").Total += mON3(1)

                                        .Item("17").Exento += mON3(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ExentoAcumulado = 0.0
                                    Else
                                        If .Item("17").Total <> 0 And EX > 0.0 Then
                                            ' Adding 0.0 leaves EX17 and Exento unchanged; the
                                            ' effect is recomputing Gravado and closing the
                                            ' budget.
                                            .Item("EX17").Total += 0.0

                                            .Item("17").Exento += 0.0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentoAcumulado = 0.0
                                        End If
                                    End If
                                Else
                                    ' Reached when EX is below the budget and either the 17 total
                                    ' is zero or the week has no holidays; a nonzero EX is then
                                    ' exempted and taken from the budget.
                                    If EX <> 0 Then
                                        .Item("EX17").Total += EX
                                        .Item("17").Exento += EX
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ExentoAcumulado -= EX
                                        ExentoAcumulado = IIf(ExentoAcumulado <= 0.0, 0.0, ExentoAcumulado)
                                    Else
                                        If .Item("17").Total <> 0.0 And EX > 0.0 Then
                                            .Item("EX17").Total += 0.0
                                            .Item("17").Exento += 0.0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentoAcumulado = 0.0
                                        End If
                                    End If
                                End If
                                ' Rest-day hours go to concept 18 through their own helper and
                                ' Exento_UMA flag.
                                Dim mON4 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Concepto.DescansoActuales, 0.0, HorasDelMes, SumaHoras, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += Concepto.DescansoActuales
                                .Item("18").Total += mON4(0)

                                SumaHoras += mON4(3)

                                ' EX here is position 3 of the rest-day result, while the partial
                                ' case below credits position 1 as exempt.
                                EX = mON4(3)
                                '25 de noviembre de 2025
                                'Cuando el descanso rebase lo ganado entonces exento sera igual al exento calculado con cincuenta o cien
                                'Y la porcion restante será gravada
                                If EX >= ExentoAcumulado And ExentoAcumulado > 0.0 Then
                                    ' Budget left and EX reaching it: exemption equals the
                                    ' remaining budget, which then drops to zero.
                                    .Item("EX18").Total += ExentoAcumulado
                                    .Item("18").Exento += ExentoAcumulado
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    ExentoAcumulado = 0.0
                                Else
                                    ' Partial case: EX positive and below the remaining budget, so
                                    ' position 1 is exempted and deducted from the budget.
                                    If EX > 0.0 And ExentoAcumulado > 0.0 And EX < ExentoAcumulado Then

                                        .Item("EX18").Total += mON4(1)
                                        .Item("18").Exento += mON4(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        ExentoAcumulado -= mON4(1)
                                        ExentoAcumulado = IIf(ExentoAcumulado <= 0.0, 0.0, ExentoAcumulado)
                                    Else
                                        ' Any other case with a nonzero 18 total only recomputes
                                        ' Gravado and closes the budget for the rest of the week.
                                        If .Item("18").Total <> 0 And EX >= 0 Then
                                            .Item("EX18").Total += 0.0

                                            .Item("18").Exento += 0.0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            ExentoAcumulado = 0.0
                                        End If
                                    End If

                                End If

                                ' Fixed overtime uses concept 10C's flag, and its exemption is
                                ' reported under EX10 together with double hours.
                                Dim mON6 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Concepto.HorasExtra_fijas, 0.0, HorasDelMes, SumaHoras, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += Concepto.HorasExtra_fijas
                                .Item("10C").Total += mON6(0)
                                ' Unlike the other helpers, position 1 (the exempt part) is what
                                ' is added to SumaHoras here.
                                SumaHoras += mON6(1)

                                'Tomados el exento con UMA o salario mínimo
                                EX = mON6(1)
                                ' Same three-way rule as rest days: cap at the remaining budget,
                                ' deduct a smaller exempt part, or otherwise close the budget.
                                If EX >= ExentoAcumulado And ExentoAcumulado > 0.0 Then
                                    .Item("EX10").Total += ExentoAcumulado
                                    .Item("10C").Exento += ExentoAcumulado
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    ExentoAcumulado = 0.0
                                Else
                                    If EX > 0.0 And ExentoAcumulado > 0.0 And EX < ExentoAcumulado Then
                                        .Item("EX10").Total += mON6(1)
                                        .Item("10C").Exento += mON6(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        ExentoAcumulado -= mON6(1)
                                        ExentoAcumulado = IIf(ExentoAcumulado <= 0.0, 0.0, ExentoAcumulado)
                                    Else
                                        If .Item("10C").Total <> 0 And EX >= 0 Then
                                            .Item("EX10").Total += 0.0
                                            .Item("10C").Exento += 0.0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            ExentoAcumulado = 0.0
                                        End If
                                    End If
                                End If
                                ' Updated only inside the IsSemanaTrunca block, so skipped weeks
                                ' do not move the marker.
                                SEMANA_ANT = Concepto.Semana
                            End If

                        Next Concepto

                        ' EX17 and EX18 are not reset by this method, so values they held before
                        ' the call are carried into EXEN as well.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' Any failure, including a helper returning Nothing after its own error, lands here
            ' and leaves the totals partly updated.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple rate is SueldoDiario divided by 8, times 3, per hour, all taxed: positions 0 and 2
    ''' carry the amount, 1 and 3 stay zero. Example: SueldoDiario 400 and 3 hours give 50 × 3 × 3 =
    ''' 450. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim mDatos(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0.0 Then
                    mDatos(0) = (.SueldoDiario / 8) * 3 * Horas
                    mDatos(2) = mDatos(0)
                    mDatos(2) = mDatos(0)
                End If

                Return mDatos

            End With
        Catch ex As Exception
            ' After the message, the function ends without Return and yields Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    'Proyecto 190
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mDatos(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim SALARIO_EX As Double = 0.0
                    Dim SALARIO_EX_10 As Double = 0.0
                    'Llena el arreglo con la remuneración 
                    If Horas > 0.0 Then
                        SALARIO_EX = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mFactor As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        SALARIO_EX_10 = SALARIO_EX * mFactor
                        mDatos(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas 'SE ASUME QUE SON DOS
                        ' This test uses SalarioMinimoDf whatever the ExentoUMA flag; at or below
                        ' it the whole amount is exempt and position 2 stays zero unless the cap
                        ' step below changes it.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then '21/04/2015
                            mDatos(1) = mDatos(0)
                            mDatos(3) = mDatos(0) 'Ojo que deberia ser el exento
                        Else
                            If mDatos(0) / 2 <= SALARIO_EX_10 Then
                                mDatos(1) = mDatos(0) / 2
                                mDatos(2) = mDatos(0) / 2
                                mDatos(3) = mDatos(0) / 2
                            Else
                                mDatos(1) = SALARIO_EX_10
                                mDatos(2) = mDatos(0) - SALARIO_EX_10
                                mDatos(3) = SALARIO_EX_10
                            End If
                        End If


                        ' AcumEx is the week's exemption already used; once adding this payment
                        ' would pass the cap, only the remainder (never below zero) is exempt and
                        ' the running sum is pinned at the cap.
                        If (AcumEx + mDatos(3)) > SALARIO_EX_10 Then
                            mDatos(1) = SALARIO_EX_10 - AcumEx
                            If mDatos(1) < 0.0 Then mDatos(1) = 0.0
                            mDatos(2) = mDatos(0) - mDatos(1)
                            mDatos(3) = SALARIO_EX_10
                        Else
                            mDatos(3) = (AcumEx + mDatos(3))
                        End If
                    End If

                    Return mDatos

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed hours use SueldoDiario divided by 7, times 2, per hour, with a cap of always five
    ''' times the reference, whatever the category, and no AcumEx capping; positions 1 and 3 always
    ''' hold the same exempt amount. Example: SueldoDiario 700, 2 hours, reference 100: amount 400,
    ''' half 200 is within the 500 cap, so exempt 200 and taxed 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer,
                                               ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mDatos(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    Dim SALARIO_EX As Double = 0.0
                    Dim cincoSDM As Double = 0.0


                    'Llena el arreglo con la remuneración 
                    If Horas > 0.0 Then
                        SALARIO_EX = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        cincoSDM = SALARIO_EX * 5
                        mDatos(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas 'SE ASUME QUE SON DOS
                        ' As with doubles, a worker at or below SalarioMinimoDf gets the whole
                        ' amount exempt and position 2 left at zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then '21/04/2015
                            mDatos(1) = mDatos(0)
                            mDatos(3) = mDatos(0) 'Ojo que deberia ser el exento
                        Else

                            'mDatos(1) = exenta
                            'mDatos(2) = gravados
                            'mDatos(3) = exento 

                            If mDatos(0) / 2 <= cincoSDM Then
                                mDatos(1) = mDatos(0) / 2
                                mDatos(2) = mDatos(0) / 2
                                mDatos(3) = mDatos(0) / 2
                            Else
                                mDatos(1) = cincoSDM
                                mDatos(2) = mDatos(0) - cincoSDM
                                mDatos(3) = cincoSDM
                            End If
                        End If

                    End If

                    Return mDatos

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
