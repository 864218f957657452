' Computes payroll income concepts for one worker and period: each method reads and writes entries
' of a concept collection keyed by code and splits a concept's Total into Exento and Gravado
' parts. Several methods also add into shared running totals such as "PGR1", "PGR2", "EXEN",
' "EX17" and "EX18", which are only added to here and never reset, so their values depend on what
' ran before. The overtime method first groups extra-time rows by week. It then prices each week's
' double, triple, holiday, rest-day and fixed hours through helper routines, spending one weekly
' exempt cap across them in that order. Each method catches its own errors and only shows them in
' a message box, so a failure leaves the collection partly updated and the run goes on.
Imports LORVAVEX.ESPIRIT.MODELO
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math


Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


#Region "Ingresos Gravado y Exentos"

    ''' <summary>
    ''' Fills concept "05" with pending days' pay. A captured day count in "DPEND" wins, then a
    ''' captured amount in "05". Otherwise, for Operacion "N", the days are derived from a date in
    ''' the previous period for a worker with nothing paid then. Nothing is returned; the results
    ''' live only in the collection.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)

        Try

            With mCONCEPTOS

                ' Both totals start at 0, so when no branch below sets them the concept ends with
                ' no pay and a zero taxable part.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado = True Then

                    ' A captured day count of 0 leaves both totals at 0 and does not fall through
                    ' to the "05" or derived branches.
                    If .Item("DPEND").Cap1 = 0 Then

                    Else
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 6 captured days with SueldoDiario 300 give Cap1 6 and Total
                        ' 1800.
                        .Item("05").Total = (.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf .Item("05").Capturado = True Then

                    If .Item("05").Cap1 = 0 Then

                    Else
                        ' Here Cap1 is taken as a ready amount, not as days, so SueldoDiario is
                        ' not applied.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Derivation runs only when the trimmed operation code is "N"; any other code
                    ' leaves the concepts at 0.
                    If Operacion.Trim = "N" Then

                        ' ALTA Y REINGRESO DEl MISMO PERIODO QUE LA BAJA
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' Applies only when the last movement, code "A" or "R", is dated
                            ' inside the previous period, inclusive at both ends; otherwise both
                            ' totals stay 0.
                            If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                ' DateDiff with DayOfYear counts whole days here, the same as Day.
                                ' Example: a movement on the 10th and a period start on the 16th
                                ' give 6 days, so at SueldoDiario 300 concept "05" totals 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                                ' A date after the period start would give a negative count, so
                                ' the count is floored at 0.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Reached when the first test fails, here with no movement code set
                            ' and nothing paid last period; the hire date must fall in the
                            ' previous period, inclusive.
                            If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)

                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' Pending days' pay is fully taxable: Exento is forced to 0 and Gravado equals
                ' Total, whichever branch ran.
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is reported and swallowed, so the caller continues with whatever totals
            ' were already set.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Treats concept "06" as fully exempt. A captured Cap1 becomes Total; otherwise the Total
    ''' already held is kept, and all of it goes to Exento with Gravado 0.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS

                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                Else

                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "07" is fully taxable, and its Total is added into the running "PGR1" total. When
    ''' the concept is not captured, the Total already held is used. Running this twice for the same
    ''' worker adds the amount to "PGR1" twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("07").Capturado = True Then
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
    ''' Same pattern as p_07_CompensacionRET for concept "08": a captured Cap1 or the held Total is
    ''' added into "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS

                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                Else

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
    ''' Computes concept "08A" as the gap between 16 daily base amounts and concept "31"'s Total,
    ''' unless Cap1 was captured. The result is added into "PGR2" and is fully taxable. Concept "31"
    ''' must already hold its Total, otherwise an uncaptured "08A" stays 0.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' importe propius 16 = 100 %

            With mCONCEPTOS

                ' The inner With targets the worker, so LoadKardexBasico runs on mTRABAJADOR; the
                ' "08A" total is cleared first so an uncaptured run with a zero "31" leaves 0.
                With mTRABAJADOR
                    mCONCEPTOS.Item("08A").Total = 0.0
                    .LoadKardexBasico()
                End With


                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma "SI" picks the daily UMA as the base; any other value picks
                    ' SalarioMinimoDf.
                    Dim BaseUma As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mXXX As Double

                    mXXX = BaseUma * 16

                    If .Item("31").Total <> 0 Then
                        ' Example: a base of 100 gives 1600; with a "31" Total of 1200, "08A"
                        ' becomes 400.
                        .Item("08A").Total = mXXX - .Item("31").Total
                    End If

                End If

                .Item("PGR2").Total += .Item("08A").Total ' AGREGAR PERCEPCION SUBSIDIO A PRESTACIONES 2 
                .Item("08A").Exento = 0.0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds weekly totals from the extra-time rows, then prices each week and spends one exempt
    ''' cap across its concepts. Only the "10", "EX10" and "11" totals are reset. Every other Cap1,
    ''' Total and Exento it touches, including "10" Exento, is added on top of what it held.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no rows collection the method returns at once and does not even clear the totals
        ' reset below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim HE As CLS_TIEMPoEXTRA
                        Dim HE_CALC As CLS_TIEMPoEXTRA
                        Dim HE_COLECCION As CLS_TIEMPoEXTRA_COLLECTION
                        Dim RES_HE As Double()
                        Dim RES_HE_3 As Double()
                        Dim RES_DES As Double()
                        Dim RES_FEST As Double()
                        Dim RES_HE_C As Double() ' hrsextrasfijes

                        ' AcumEx carries the exempt amount gathered so far in the current week and
                        ' is handed to the helpers so they can trim their exempt part.
                        Dim AcumEx As Double

                        ' nSemAT holds the previous week number; it starts at 0 and is set back to
                        ' 0 between the two loops.
                        Dim nSemAT As Integer
                        Dim nSemActual As Integer
                        Dim nSemanas As Double

                        AcumEx = 0.0

                        .Item("10").Total = 0.0
                        .Item("EX10").Total = 0.0
                        .Item("11").Total = 0.0

                        HE_COLECCION = New CLS_TIEMPoEXTRA_COLLECTION

                        nSemActual = 0

                        ' First pass, merging rows per week. Each row is compared only with the
                        ' previous row's week, so only consecutive rows of the same week merge.
                        ' nSemActual counts rows, not weeks.
                        For Each HE_CALC In mCONCEPTOSHrs

                            nSemActual = nSemActual + 1

                            If HE_CALC.Semana = nSemAT Then
                                ' The running group is fetched back by its week key, which matches
                                ' the ClaveConcepto set when the group was created.
                                HE = HE_COLECCION.Item(HE_CALC.Semana.ToString)
                            Else
                                HE = New CLS_TIEMPoEXTRA
                                HE.ClaveConcepto = HE_CALC.Semana.ToString
                            End If

                            With HE

                                ' Every counter of the row is summed into the week group, and the
                                ' period key and week number are taken from the latest row.
                                .DescansoActuales = HE.DescansoActuales + HE_CALC.DescansoActuales
                                .DescansoAnteriores = HE.DescansoAnteriores + HE_CALC.DescansoAnteriores
                                .DescansoTotal = HE.DescansoTotal + HE_CALC.DescansoTotal

                                .FestivoActual = HE.FestivoActual + HE_CALC.FestivoActual
                                .FestivoAnteriores = HE.FestivoAnteriores + HE_CALC.FestivoAnteriores
                                .FestivoTotal = HE.FestivoTotal + HE_CALC.FestivoTotal

                                .HorasExtraActuales = HE.HorasExtraActuales + HE_CALC.HorasExtraActuales
                                .HorasExtraAnteriores = HE.HorasExtraAnteriores + HE_CALC.HorasExtraAnteriores
                                .HorasExtraTotales = HE.HorasExtraTotales + HE_CALC.HorasExtraTotales
                                .HorasExtra_fijas = HE.HorasExtra_fijas + HE_CALC.HorasExtra_fijas

                                .ClavePeriodo = HE_CALC.ClavePeriodo

                                .Semana = HE_CALC.Semana

                                HE_COLECCION.Add(HE)

                            End With

                            nSemAT = HE_CALC.Semana

                        Next

                        nSemAT = 0

                        ' The Exento_UMA flag of concept "10" picks daily UMA or SalarioMinimoDf
                        ' as the base for the weekly cap.
                        Dim ValorUMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each HE_CALC In HE_COLECCION

                            ' A category starting with "Q" gets a cap of 10 base days, any other
                            ' category 5. Example: a base of 100 gives 1000 for "Q" and 500
                            ' otherwise. The cap is rebuilt for each week group.
                            Dim nK20DiaxSalXProm As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            Dim ExentoMontoHorasExtras As Double = ValorUMA * nK20DiaxSalXProm


                            'horas extras dobles
                            If HE_CALC.Semana <> nSemAT Then
                                ' The running exempt sum restarts whenever the week differs from
                                ' the last priced week.
                                AcumEx = 0
                            End If

                            ' nSemanas is the row count from the first pass and is the same for
                            ' every week.
                            nSemanas = nSemActual

                            ' Hours up to 18 for "Q" or 9 otherwise count as double and the rest
                            ' as triple. Example: 20 hours in a "Q" period give 18 double and 2
                            ' triple; 12 hours otherwise give 9 double and 3 triple.
                            Dim nExentos As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9) ' FACTOR DE EXENTOS 18//9

                            HE_CALC.HorasExtraDobles += IIf(HE_CALC.HorasExtraActuales >= nExentos, nExentos, HE_CALC.HorasExtraActuales)
                            HE_CALC.HorasExtraTriples += IIf(HE_CALC.HorasExtraActuales >= nExentos, HE_CALC.HorasExtraActuales - nExentos, 0)

                            ' HE still holds the last group built by the first pass, so this one
                            ' flag decides for every week whether it is priced.
                            If Not HE.IsSemanaTrunca Then

                                ' The result carries the amount in index 0, the exempt part in 1,
                                ' the taxable part in 2 and the capped running exempt sum in 3.
                                RES_HE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HE_CALC.HorasExtraDobles, 0.0, CInt(nSemanas), AcumEx, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += HE_CALC.HorasExtraDobles
                                .Item("10").Total += RES_HE(0)

                                AcumEx = AcumEx + RES_HE(3) 'monto + acumulado

                                ' When the exempt part reaches the cap, only the cap is exempted
                                ' and the cap is spent, so later concepts that week get no exempt
                                ' share. In this branch nothing goes into "PGR1".
                                If RES_HE(1) >= ExentoMontoHorasExtras Then


                                    .Item("EX10").Total += ExentoMontoHorasExtras
                                    .Item("10").Exento += ExentoMontoHorasExtras
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    ' ya no hay monto exento en horas extras

                                    ExentoMontoHorasExtras = 0.0

                                Else

                                    ' Otherwise the whole exempt part is used and the taxable part
                                    ' goes into "PGR1". The cap then shrinks by the exempt amount,
                                    ' floored at 0.
                                    .Item("EX10").Total += RES_HE(1)
                                    .Item("PGR1").Total += RES_HE(2)
                                    .Item("10").Exento += RES_HE(1)

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    ExentoMontoHorasExtras = ExentoMontoHorasExtras - RES_HE(1)

                                    '                final igual a cero
                                    ExentoMontoHorasExtras = IIf(ExentoMontoHorasExtras <= 0.0, 0.0, ExentoMontoHorasExtras)


                                End If


                                'horas extras triples
                                ' NO ACUMULAN PARA COBER BASE HUMANA


                                RES_HE_3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HE_CALC.HorasExtraTriples)

                                ' Triple hours get no exempt share and touch neither AcumEx nor
                                ' the cap; their full amount is taxable and is also added into
                                ' "PGR1".
                                .Item("11").Cap1 += HE_CALC.HorasExtraTriples
                                .Item("11").Total += RES_HE_3(0)

                                .Item("PGR1").Total += RES_HE_3(2)

                                .Item("11").Exento = 0.0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                'festivo

                                RES_FEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HE_CALC.FestivoActual, 0.0, nSemanas, AcumEx, .Item("17").Exento_UMA)

                                ' The holiday results are read as amount in index 0 and exempt
                                ' part in 1, with index 3 added to AcumEx.
                                .Item("17").Cap1 += HE_CALC.FestivoActual
                                .Item("17").Total += RES_FEST(0)

                                AcumEx = AcumEx + RES_FEST(3)
                                ' And binds tighter than Or in Visual Basic, so this reads
                                ' RES_FEST(1) >= cap Or (cap > 0 And 17 total <> 0 And
                                ' FestivoActual > 0). While any cap is left, RES_FEST(1) is
                                ' exempted up to that cap and the cap drops to 0, so rest day
                                ' and fixed hours get no exempt share that week.
                                If RES_FEST(1) >= ExentoMontoHorasExtras Or ExentoMontoHorasExtras > 0 And .Item("17").Total <> 0 And HE_CALC.FestivoActual > 0 Then

                                    If ExentoMontoHorasExtras > 0 Then

                                        .Item("EX17").Total += Min(RES_FEST(1), ExentoMontoHorasExtras)
                                        .Item("17").Exento += Min(RES_FEST(1), ExentoMontoHorasExtras)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ExentoMontoHorasExtras = 0

                                    Else

                                        ' This path adds nothing to the exempt totals; it only
                                        ' recomputes Gravado and clears the cap.
                                        If .Item("17").Total <> 0 And RES_FEST(1) > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentoMontoHorasExtras = 0
                                        End If

                                    End If

                                Else

                                    ' When the combined test fails, a non-zero holiday exempt part
                                    ' is exempted in full and deducted from the cap, floored at 0.
                                    If RES_FEST(1) <> 0 Then

                                        .Item("EX17").Total += RES_FEST(1)
                                        .Item("17").Exento += RES_FEST(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ExentoMontoHorasExtras = ExentoMontoHorasExtras - RES_FEST(1)
                                        '                final igual a cero
                                        ExentoMontoHorasExtras = IIf(ExentoMontoHorasExtras <= 0.0, 0.0, ExentoMontoHorasExtras)

                                    Else

                                        If .Item("17").Total <> 0 And RES_FEST(1) > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentoMontoHorasExtras = 0
                                        End If
                                    End If

                                End If

                                'descanso

                                RES_DES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HE_CALC.DescansoActuales, 0.0, nSemanas, AcumEx, .Item("18").Exento_UMA)

                                ' Rest-day results are read the same way: amount in index 0,
                                ' exempt part in 1, and index 3 added to AcumEx.
                                .Item("18").Cap1 += HE_CALC.DescansoActuales
                                .Item("18").Total += RES_DES(0)

                                AcumEx = AcumEx + RES_DES(3)

                                ' The test uses this call's exempt part RES_DES(1), which the
                                ' partial branch below exempts.
                                If RES_DES(1) >= ExentoMontoHorasExtras And ExentoMontoHorasExtras > 0 Then

                                    .Item("EX18").Total += ExentoMontoHorasExtras
                                    .Item("18").Exento += ExentoMontoHorasExtras
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    ' ya no hay monto exento en horas extras

                                    ExentoMontoHorasExtras = 0.0


                                Else

                                    ' A positive exempt part below the remaining cap is exempted
                                    ' in full and deducted from it.
                                    If RES_DES(1) > 0 And ExentoMontoHorasExtras > 0 And RES_DES(1) < ExentoMontoHorasExtras Then
                                        .Item("EX18").Total += RES_DES(1)
                                        .Item("18").Exento += RES_DES(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        ExentoMontoHorasExtras = ExentoMontoHorasExtras - RES_DES(1)
                                        '                final igual a cero
                                        ExentoMontoHorasExtras = IIf(ExentoMontoHorasExtras <= 0.0, 0.0, ExentoMontoHorasExtras)
                                    Else

                                        ' Anything else exempts nothing further for rest days.
                                        ' When concept "18" has a Total and RES_DES(3) is not
                                        ' negative, it recomputes Gravado and clears the cap.
                                        If .Item("18").Total <> 0 And RES_DES(3) >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            ExentoMontoHorasExtras = 0
                                        End If

                                    End If

                                End If

                                'horas extras hrsextrasfijes


                                RES_HE_C = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HE_CALC.HorasExtra_fijas, 0.0, CInt(nSemanas), AcumEx, .Item("10C").Exento_UMA)

                                ' Fixed hours add their Cap1 and amount to "10C", but their exempt
                                ' share goes into "EX10", shared with double hours. AcumEx grows
                                ' by index 1, which the fixed-hours helper always sets equal to
                                ' index 3.
                                .Item("10C").Cap1 += HE_CALC.HorasExtra_fijas
                                .Item("10C").Total += RES_HE_C(0)

                                AcumEx = AcumEx + RES_HE_C(1)

                                If RES_HE_C(1) >= ExentoMontoHorasExtras And ExentoMontoHorasExtras > 0 Then

                                    .Item("EX10").Total += ExentoMontoHorasExtras
                                    .Item("10C").Exento += ExentoMontoHorasExtras
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    ExentoMontoHorasExtras = 0.0

                                Else

                                    If RES_HE_C(1) > 0 And ExentoMontoHorasExtras > 0 And RES_HE_C(1) < ExentoMontoHorasExtras Then


                                        .Item("EX10").Total += RES_HE_C(1)
                                        .Item("10C").Exento += RES_HE_C(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        ExentoMontoHorasExtras = ExentoMontoHorasExtras - RES_HE_C(1)
                                        '                final igual a cero
                                        ExentoMontoHorasExtras = IIf(ExentoMontoHorasExtras <= 0.0, 0.0, ExentoMontoHorasExtras)

                                    Else
                                        ' As with rest days, this path only recomputes Gravado and
                                        ' clears the cap once "10C" has a Total.
                                        If .Item("10C").Total <> 0 And RES_HE_C(1) >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            ExentoMontoHorasExtras = 0
                                        End If
                                    End If

                                End If


                                'guardar la semana anterior
                                nSemAT = HE_CALC.Semana

                            End If

                        Next

                        ' After all weeks the exempt accumulators are added into "EXEN". "EX17"
                        ' and "EX18" are not reset in this method, so any value they held before
                        ' also flows in.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' An error stops the remaining weeks and is only shown, so the concepts keep the
            ' partial sums already reached.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, SueldoDiario divided by 8. Example:
    ''' SueldoDiario 400 and 2 hours give 300 in index 0 and the same in index 2, with indexes 1 and
    ''' 3 left at 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()

        ' Dim RES(3) gives four elements, indexes 0 to 3.
        Dim RES(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then

                    ' horas extras triples
                    RES(0) = (.SueldoDiario / 8 * 3) * Horas
                    RES(2) = RES(0)

                    RES(2) = RES(0)

                End If

                SUB_HORAS_EXTRAS_TRIPLES_01_ = RES

            End With

        Catch ex As Exception
            ' An error here leaves the function result as Nothing, so indexing it in the caller
            ' throws and lands in the caller's handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function


#End Region


    ''' <summary>
    ''' Prices double hours at twice SueldoDiario divided by 8 per hour and splits the amount into
    ''' exempt and taxable parts. It then trims the exempt part so the week's running exempt sum
    ''' never passes the cap MontoEx. Five elements are returned: amount, exempt, taxable, capped
    ''' running exempt sum, and index 4 left at 0. Zero or negative hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, _
     AcumEx As Double, ExentoUMA As Boolean) As Double()

        Dim RES(4) As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Horas > 0 Then

                        Dim ValorUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The cap is 10 base days for a "Q" category and 5 otherwise, the same
                        ' rule as the weekly cap in p_10_HORAS_EXTRAS_.
                        Dim FactorUMA As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        Dim MontoEx As Double = ValorUMA * FactorUMA

                        ' horas extras dobles
                        RES(0) = (.SueldoDiario / 8 * 2) * Horas


                        ' At or below SalarioMinimoDf the whole amount is exempt and the taxable
                        ' part stays 0.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            RES(1) = RES(0)
                            RES(3) = RES(0)

                        Else


                            ' Above it, half the amount is exempt, up to MontoEx. Example:
                            ' SueldoDiario 400 and 9 hours give 900; with MontoEx 500 that is 450
                            ' exempt and 450 taxable, assuming SalarioMinimoDf is below 400.
                            If RES(0) / 2 <= MontoEx Then
                                RES(1) = RES(0) / 2
                                RES(2) = RES(0) / 2
                                RES(3) = RES(0) / 2

                            Else

                                RES(1) = MontoEx
                                RES(2) = RES(0) - MontoEx
                                RES(3) = MontoEx
                            End If

                        End If

                        ' Continuing the example with AcumEx 200: 200 + 450 exceeds 500, so the
                        ' exempt part drops to 300 and index 3 becomes 500, while the taxable part
                        ' stays as computed. With AcumEx 0, index 3 becomes 0 + 450.
                        If AcumEx + RES(3) > MontoEx Then
                            RES(1) = MontoEx - AcumEx

                            ' If earlier amounts already used up the cap, the exempt part is
                            ' floored at 0 rather than going negative.
                            If RES(1) < 0 Then
                                RES(1) = 0
                            End If

                            RES(3) = MontoEx
                        Else


                            RES(3) = AcumEx + RES(3)

                        End If

                    End If

                    SUB_HORAS_EXTRAS_DOBLES_P_ = RES

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed extra hours at twice SueldoDiario divided by 7 per hour, with the same exempt
    ''' and taxable split as the double-hours helper. The cap is 5 base days for every category, and
    ''' AcumEx is not applied, so index 3 always equals index 1. Example: SueldoDiario 350 and 4
    ''' hours give 400; with a cap of 500, 200 is exempt and 200 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, _
AcumEx As Double, ExentoUMA As Boolean) As Double()

        Dim RES(4) As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Horas > 0 Then

                        Dim ValorUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoEx As Double = ValorUMA * 5

                        ' horas extras dobles
                        RES(0) = (.SueldoDiario / 7 * 2) * Horas


                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            RES(1) = RES(0)
                            RES(3) = RES(0)

                        Else


                            If RES(0) / 2 <= MontoEx Then
                                RES(1) = RES(0) / 2
                                RES(2) = RES(0) / 2
                                RES(3) = RES(0) / 2

                            Else

                                RES(1) = MontoEx
                                RES(2) = RES(0) - MontoEx
                                RES(3) = MontoEx
                            End If

                        End If


                    End If

                    SUB_HORAS_EXTRAS_FIJAS_P_ = RES

                End With
            End With

        Catch ex As Exception
            ' As in the other helpers, an error leaves the result as Nothing for the caller.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function
End Class
