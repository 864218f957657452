' Prices a worker's overtime, holiday and rest-day pay for a period and splits each amount into
' exempt and taxable parts. The exempt cap is five times a daily limit, either the UMA or the
' minimum wage. The main routine first merges the time-extra records by week. For each week it
' calls pricing helpers that return arrays of amount, exempt part and taxable part, and shares one
' exempt pool among concepts 10, 17, 18 and 10C in that order before rolling EX10, EX17 and EX18
' into EXEN. The captured-concept routines (10A, 10B, 10C, 11A) work from the manually entered
' Cap1 values, and 10C reads the exempt amounts of 10, 17 and 18, so it depends on the main
' routine having run first. Errors are shown in a message box instead of being raised.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Datos
Imports LORVAVEX.DATOS.FN_BASE_DATOS
Imports LORVAVEX.Procesos.CN_GLOBALES
Imports LORVAVEX.Procesos.FN_OPERACIONES_CORE
Imports LORVAVEX.Procesos.CN_CALCULO
Imports LORVAVEX.ESPIRIT.CLS_GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

#Region "Tiempo Extra"

    '*** Conceptos que requeriran que se implementen los dos botones de cálculo de horas extra
    Public Overridable Function p_10_HORAS_EXTRAS_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        '*** SOLO ENTRA SI EXISTE ALGUNA HORA EXTRA CAPTURADA
        If mCONCEPTOSHrs Is Nothing Then
            ' With no time-extra collection nothing is touched. The function never assigns a
            ' return value, so it always returns Nothing and all of its output goes into
            ' mCONCEPTOS.
            Exit Function
        End If

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR

                        ' DECLARACION DE VAR. CALCULO
                        Dim horasEx As CLS_TIEMPoEXTRA
                        Dim unHextra As CLS_TIEMPoEXTRA
                        Dim dblTope As Double
                        Dim dblTope2 As Double
                        Dim DblMonto1 As Double
                        Dim DblMonto16 As Double
                        Dim dblExentoAcum As Double
                        Dim dblExentoAcum2 As Double
                        Dim dblExentoAcum3 As Integer
                        Dim ArrCalculo() As Double
                        Dim ArrCalculo2() As Double
                        Dim ArrCalculo16() As Double
                        Dim dblExentoAcum17 As Double
                        Dim dblExentoAcum18 As Double
                        Dim dblLimExentos As Double
                        Dim intSemana As Integer = 0
                        Dim intSemanaAnt As Integer = 0
                        Dim intSemanaAct As Integer = 0

                        ' Only 10, EX10 and 11 are zeroed here. The totals of 17, 18, 10C, EX17,
                        ' EX18, PGR1 and EXEN are increased with +=, so they build on whatever the
                        ' collection already holds.
                        mCONCEPTOS("10").Total = 0.00#
                        mCONCEPTOS("EX10").Total = 0.00#
                        mCONCEPTOS("11").Total = 0.00#

                        dblExentoAcum = 0.00#
                        ' lhrsExtras collapses the input records into one object per week. Each
                        ' object is keyed by the week number as text, which the later lookup by
                        ' unHextra.Semana.ToString relies on.
                        Dim lhrsExtras As New CLS_TIEMPoEXTRA_COLLECTION
                        intSemana = 0
                        ' intSemana counts records, not distinct weeks, and ends equal to the
                        ' number of input records. A week object is reused only when Semana
                        ' matches the previous record's, so merging relies on records of the same
                        ' week being adjacent. For example, weeks 1,1,2 give a week-1 object
                        ' holding the first two records' hours summed, plus a week-2 object.
                        For Each unHextra In mCONCEPTOSHrs
                            intSemana = intSemana + 1
                            If unHextra.Semana <> intSemanaAnt Then
                                horasEx = New CLS_TIEMPoEXTRA
                                horasEx.ClaveConcepto = unHextra.Semana.ToString
                            Else
                                horasEx = lhrsExtras.Item(unHextra.Semana.ToString)
                            End If
                            horasEx.DescansoActuales += unHextra.DescansoActuales
                            horasEx.DescansoAnteriores += unHextra.DescansoAnteriores
                            horasEx.DescansoTotal += unHextra.DescansoTotal
                            horasEx.FestivoActual += unHextra.FestivoActual
                            horasEx.FestivoAnteriores += unHextra.FestivoAnteriores
                            horasEx.FestivoTotal += unHextra.FestivoTotal
                            horasEx.HorasExtraActuales += unHextra.HorasExtraActuales
                            horasEx.HorasExtraAnteriores += unHextra.HorasExtraAnteriores
                            horasEx.HorasExtraTotales += unHextra.HorasExtraTotales
                            horasEx.HorasExtra_fijas += unHextra.HorasExtra_fijas
                            horasEx.ClavePeriodo = unHextra.ClavePeriodo
                            horasEx.Semana = unHextra.Semana
                            lhrsExtras.Add(horasEx)
                            intSemanaAnt = unHextra.Semana
                        Next

                        ' Resetting to zero makes the first record of the second loop count as a
                        ' new week, so dblExentoAcum starts from zero for it.
                        intSemanaAnt = 0

                        ' The pool limit uses concept 10's Exento_UMA flag, which is also the flag
                        ' the doubles helper gets. Festivo, descanso and fixed hours use their own
                        ' concepts' flags, so their caps can be based on a different limit.
                        dblLimExentos = IIf(mCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each unHextra In lhrsExtras

                            ' The weekly exempt pool is five times the daily limit and is
                            ' recreated for each merged week. Concepts 10, 17, 18 and 10C draw
                            ' from it in that order until it is empty. A limit of 100 gives a pool
                            ' of 500.
                            Dim descansosFestivos As Double = dblLimExentos * 5

                            If unHextra.Semana <> intSemanaAnt Then
                                dblExentoAcum = 0.0#
                            End If

                            ' The record count is passed as the exemption multiplier.
                            ' SUB_DESCANSO_ multiplies its cap by it, while SUB_FESTIVO_ replaces
                            ' it with its own rounded-up day count.
                            dblExentoAcum2 = intSemana
                            dblExentoAcum3 = 9
                            ' The first nine current hours count as double and the rest as triple.
                            ' Twelve hours give 9 double and 3 triple; seven hours give 7 double
                            ' and 0 triple.
                            unHextra.HorasExtraDobles += IIf(unHextra.HorasExtraActuales >= dblExentoAcum3, dblExentoAcum3, unHextra.HorasExtraActuales)
                            unHextra.HorasExtraTriples += IIf(unHextra.HorasExtraActuales >= dblExentoAcum3, unHextra.HorasExtraActuales - dblExentoAcum3, 0)

                            '   Copiado del concepto 11 por requerimiento
                            If Not horasEx.IsSemanaTrunca Then
                                '   Si es semana completa se
                                ArrCalculo = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, unHextra.HorasExtraDobles, 0, dblExentoAcum2, dblExentoAcum, mCONCEPTOS("10").Exento_UMA)
                                ' The block only runs when IsSemanaTrunca is false on horasEx,
                                ' which after the grouping loop holds the last week built, so that
                                ' one flag governs every week. From the doubles helper,
                                ' ArrCalculo(0) is the amount and ArrCalculo(1) the exempt part;
                                ' the exempt part is also added to the week's running
                                ' dblExentoAcum.
                                mCONCEPTOS("10").Cap1 += unHextra.HorasExtraDobles
                                mCONCEPTOS("10").Total += ArrCalculo(0)
                                dblExentoAcum += ArrCalculo(1)

                                '*** ARMADO DE ARREGLO PARA TIEMPO EXTRA
                                dblTope = ArrCalculo(1)

                                '*** VERIFICANDO LIMITE DE EXENTOS
                                If dblTope >= descansosFestivos Then

                                    ' Because the doubles helper caps its exempt part at the same
                                    ' five-times limit, dblTope can only reach a full pool when
                                    ' that cap was hit. Then the whole pool becomes exempt and
                                    ' nothing remains for this week's other concepts. Example: a
                                    ' salary of 480 with 9 hours gives 1080, capped to 500, which
                                    ' equals the pool.
                                    mCONCEPTOS("EX10").Total += descansosFestivos
                                    mCONCEPTOS("10").Exento += descansosFestivos
                                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                                    descansosFestivos = 0.0#

                                ElseIf mCONCEPTOS("10").Total > 0.0# Then
                                    ' Otherwise the helper's exempt part is taken and the pool
                                    ' shrinks by it, clamped at zero. An exempt part of 450 leaves
                                    ' 50 for festivo, descanso and fixed hours. Gravado is
                                    ' recomputed from the cumulative Total and Exento, so it
                                    ' covers all weeks so far.
                                    mCONCEPTOS("EX10").Total += ArrCalculo(1)
                                    mCONCEPTOS("10").Exento += ArrCalculo(1)
                                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                                    '*** VARIABLE PARA VALIDAR EXENTOS
                                    descansosFestivos -= ArrCalculo(1)
                                    descansosFestivos = IIf(descansosFestivos <= 0.0#, 0, descansosFestivos)
                                End If

                                'Bloque de Triples
                                ArrCalculo = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, unHextra.HorasExtraTriples)
                                ' Triple hours are fully taxable: 11's Exento is forced to zero
                                ' each week and the helper's copy of the amount in (2) is added to
                                ' PGR1. With a salary of 400 and 3 hours the amount is 450.
                                mCONCEPTOS("11").Cap1 += unHextra.HorasExtraTriples
                                mCONCEPTOS("11").Total += ArrCalculo(0)
                                mCONCEPTOS("PGR1").Total += ArrCalculo(2)
                                mCONCEPTOS("11").Exento = 0.0#
                                mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento


                                ArrCalculo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, unHextra.FestivoActual, 0,
                                    dblExentoAcum2, dblExentoAcum, mCONCEPTOS("17").Exento_UMA)

                                ' SUB_FESTIVO_ caps its exempt part at five times the limit per
                                ' started day, but the pool decides how much is actually exempt.
                                mCONCEPTOS("17").Cap1 += unHextra.FestivoActual
                                mCONCEPTOS("17").Total += ArrCalculo(0)
                                dblExentoAcum += ArrCalculo(1)

                                dblTope = ArrCalculo(1)

                                If dblTope >= descansosFestivos And descansosFestivos > 0.0# Then
                                    ' There are three outcomes. An exempt part at or above the
                                    ' remaining pool takes the whole pool and empties it. A
                                    ' smaller positive part is taken and the pool is reduced by
                                    ' it. Otherwise only Gravado is refreshed. For example, a pool
                                    ' of 50 against a festivo exempt part of 600 gives 50 exempt.
                                    mCONCEPTOS("EX17").Total += descansosFestivos
                                    mCONCEPTOS("17").Exento += descansosFestivos
                                    mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                                    descansosFestivos = 0.0#
                                Else
                                    If dblTope > 0.0# And descansosFestivos > 0.0# And dblTope < descansosFestivos Then
                                        mCONCEPTOS("EX17").Total += ArrCalculo(1)
                                        mCONCEPTOS("17").Exento += ArrCalculo(1)
                                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                                        descansosFestivos -= ArrCalculo(1)
                                        descansosFestivos = IIf(descansosFestivos <= 0.0#, 0, descansosFestivos)
                                    Else
                                        ' Adding zero leaves Exento unchanged, so this only keeps
                                        ' Gravado equal to Total minus Exento once the pool is
                                        ' used up.
                                        If Not mCONCEPTOS("17").Total = 0.0# And dblTope > 0.0# Then
                                            mCONCEPTOS("EX17").Total += 0.0#
                                            mCONCEPTOS("17").Exento += 0.0#
                                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                                        End If
                                    End If
                                End If

                                '   Conceptos Descanso
                                ArrCalculo = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, unHextra.DescansoActuales, 0,
                                                                   dblExentoAcum2, dblExentoAcum, mCONCEPTOS("18").Exento_UMA)

                                ' SUB_DESCANSO_ caps at five times the limit times the record
                                ' count and is then split against the same pool, using the same
                                ' three outcomes as festivo.
                                mCONCEPTOS("18").Cap1 += unHextra.DescansoActuales
                                mCONCEPTOS("18").Total += ArrCalculo(0)
                                dblExentoAcum += ArrCalculo(1)
                                dblTope = ArrCalculo(1)

                                If dblTope >= descansosFestivos And descansosFestivos > 0.0# Then
                                    mCONCEPTOS("EX18").Total += descansosFestivos
                                    mCONCEPTOS("18").Exento += descansosFestivos
                                    mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                                    descansosFestivos = 0.0#
                                Else
                                    If dblTope > 0.0# And descansosFestivos > 0.0# And dblTope < descansosFestivos Then
                                        mCONCEPTOS("EX18").Total += ArrCalculo(1)
                                        mCONCEPTOS("18").Exento += ArrCalculo(1)
                                        mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                                        descansosFestivos -= ArrCalculo(1)
                                        descansosFestivos = IIf(descansosFestivos <= 0.0#, 0, descansosFestivos)
                                    Else
                                        ' Here the fallback also fires when dblTope is zero, and
                                        ' it empties the pool, so 10C gets no exempt share from
                                        ' this week.
                                        If Not mCONCEPTOS("18").Total = 0.0# And dblTope >= 0.0# Then
                                            mCONCEPTOS("EX18").Total += 0.0#
                                            mCONCEPTOS("18").Exento += 0.0#
                                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                                            descansosFestivos = 0.0#
                                        End If
                                    End If
                                End If
                                '   Conceptos Descanso
                                'Final de concepto renumerado desde el festivo
                                ArrCalculo16 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, unHextra.HorasExtra_fijas, 0,
                                                                   dblExentoAcum2, dblExentoAcum, mCONCEPTOS("10C").Exento_UMA)

                                ' Fixed hours are priced at daily salary over 7 per hour. Their
                                ' exempt share is reported under EX10, not a separate EX concept,
                                ' while 10C keeps its own Exento and Gravado.
                                mCONCEPTOS("10C").Cap1 += unHextra.HorasExtra_fijas
                                mCONCEPTOS("10C").Total += ArrCalculo16(0)
                                dblExentoAcum += ArrCalculo16(1)

                                dblTope = ArrCalculo16(1)

                                If dblTope >= descansosFestivos And descansosFestivos > 0.0# Then
                                    mCONCEPTOS("EX10").Total += descansosFestivos
                                    mCONCEPTOS("10C").Exento += descansosFestivos
                                    mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                                    descansosFestivos = 0.0#
                                Else
                                    If dblTope > 0.0# And descansosFestivos > 0.0# And dblTope < descansosFestivos Then
                                        mCONCEPTOS("EX10").Total += ArrCalculo16(1)
                                        mCONCEPTOS("10C").Exento += ArrCalculo16(1)
                                        mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                                        descansosFestivos -= ArrCalculo(1)
                                        descansosFestivos = IIf(descansosFestivos <= 0.0#, 0, descansosFestivos)
                                    Else
                                        If Not mCONCEPTOS("10C").Total = 0.0# And dblTope >= 0.0# Then
                                            mCONCEPTOS("EX10").Total += 0.0#
                                            mCONCEPTOS("10C").Exento += 0.0#
                                            mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                                            descansosFestivos = 0.0#
                                        End If
                                    End If
                                End If
                                'Final de concepto renumerado desde el festivo

                                intSemanaAnt = unHextra.Semana
                            End If

                        Next

                        With mCONCEPTOS
                            ' The rollup happens once, after all weeks. Because EX10 also received
                            ' 10C's exempt share in the loop, EXEN includes it.
                            .Item("EXEN").Total += .Item("EX10").Total

                            .Item("EXEN").Total += .Item("EX17").Total
                            .Item("EXEN").Total += .Item("EX18").Total


                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed. Any concept values written before the failure
            ' stay in the collection. This includes failures from indexing a helper result that
            ' came back as Nothing.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function


    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Four elements, 0 to 3: (0) is the amount and (2) a copy of it, while (1) and (3) stay
        ' zero. Hours of zero or less give all zeros.
        Dim Extra(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0.0# Then
                    ' The hourly rate is the daily salary over an 8-hour day, times 3. A salary of
                    ' 400 gives 150 per hour.
                    Extra(0) = ((.SueldoDiario / 8) * 3) * Horas
                    Extra(2) = Extra(0)
                    Extra(2) = Extra(0)
                End If
            End With
            Return Extra
        Catch ex As Exception
            ' After the message the function falls through and returns Nothing, so a caller
            ' indexing the result fails inside its own Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
       ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Five elements: (0) amount, (1) exempt, (2) taxable, (3) exempt again, (4) always zero.
        ' Hours of zero or less leave all of them zero.
        Dim Extra(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0.0# Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is five times the selected daily limit, independent of the hour
                        ' count.
                        Dim exento As Double = UMA * 5

                        ' Double pay is 2 × (daily salary / 8) per hour. Half of it is exempt up
                        ' to the cap and the rest is taxable. With a limit of 100 and a salary of
                        ' 400, 9 hours give 900: half is 450 ≤ 500, so 450 is exempt and 450
                        ' taxable. A salary of 480 gives 1080, so 500 is exempt and 580 taxable.
                        Extra(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        If Extra(0) / 2 <= exento Then
                            Extra(1) = Extra(0) / 2
                            Extra(2) = Extra(0) / 2
                            Extra(3) = Extra(0) / 2
                        Else
                            Extra(1) = exento
                            Extra(2) = Extra(0) - exento
                            Extra(3) = exento
                        End If
                    End If
                End With
            End With
            Return Extra
        Catch ex As Exception
            ' On error the function returns Nothing after the message.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
       ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Extra(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0.0# Then
                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim exento As Double = UMA * 5

                        ' Same split as the doubles helper, but the hourly base is daily salary
                        ' over 7. A salary of 350 gives 100 per hour, so 6 hours give 600, of
                        ' which 300 is exempt if the cap allows.
                        Extra(0) = ((mTRABAJADOR.SueldoDiario / 7) * 2) * Horas
                        If Extra(0) / 2 <= exento Then
                            Extra(1) = Extra(0) / 2
                            Extra(2) = Extra(0) / 2
                            Extra(3) = Extra(0) / 2
                        Else
                            Extra(1) = exento
                            Extra(2) = Extra(0) - exento
                            Extra(3) = exento
                        End If
                    End If
                End With
            End With
            Return Extra
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, _
    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Extra(4) As Double


        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0.0# Then

                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap scales with nExentos, which the main routine passes as the
                        ' record count. A limit of 100 with 3 records gives 1500.
                        Dim exento As Double = UMA * 5 * nExentos

                        ' Each rest day pays double the daily salary, and half of it is exempt up
                        ' to the cap. One day at 400 gives 800, of which 400 is exempt.
                        Extra(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If Extra(0) / 2 <= exento Then
                            Extra(1) = Extra(0) / 2
                            Extra(2) = Extra(0) / 2
                            Extra(3) = Extra(0) / 2
                        Else
                            Extra(1) = exento
                            Extra(2) = Extra(0) - exento
                            Extra(3) = exento
                        End If
                    End If
                End With
            End With

            Return Extra
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, _
    ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Extra(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0.0# Then

                        Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' nExentos is replaced by Dias rounded up to whole days: 1.5 becomes 2, 2
                        ' stays 2 and 0.25 becomes 1. The incoming nExentos is therefore ignored.
                        nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim exento As Double = UMA * 5 * nExentos

                        ' A salary of 400 over 1.5 days gives 1200 with a half of 600. With a
                        ' limit of 100 the cap is 1000, so 600 is exempt and 600 taxable.
                        Extra(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If Extra(0) / 2 <= exento Then
                            Extra(1) = Extra(0) / 2
                            Extra(2) = Extra(0) / 2
                            Extra(3) = Extra(0) / 2
                        Else
                            Extra(1) = exento
                            Extra(2) = Extra(0) - exento
                            Extra(3) = exento
                        End If
                    End If
                End With
            End With
            Return Extra
        Catch ex As Exception
            ' On error the function returns Nothing after the message, like the other helpers.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    'HORAS EXTRAS DOBLES
    Public Function p_10A_HorasDobles( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dblLimitExentos As Double = IIf(.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Exento and Gravado are cleared on every call so that repeated runs do not
                    ' build on earlier values.
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = 0
                    ' When not captured, Total keeps whatever it already held and is still treated
                    ' as fully taxable if it is nonzero.
                    If .Item("10A").Capturado Then
                        .Item("10A").Total = .Item("10A").Cap1
                    End If
                    If Not .Item("10A").Total = 0 Then
                        ' 10A is always fully taxable, so the amount added to EX10 is zero.
                        .Item("10A").Exento = 0.0#
                        .Item("10A").Gravado = .Item("10A").Total
                        .Item("EX10").Total += .Item("10A").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function
    'HORAS EXTRAS DOBLES CAPTURADAS
    Public Function p_10B_HorasDoblesCapturadas( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Here the UMA choice comes from the text flag AplicaUma = "SI", not the
                    ' Boolean Exento_UMA used by the main routine.
                    Dim dblLimitExentos As Double = IIf(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dblExe As Double = dblLimitExentos * 5 * 1
                    .Item("10B").Exento = 0
                    .Item("10B").Gravado = 0
                    If .Item("10B").Capturado Then
                        .Item("10B").Total = .Item("10B").Cap1
                        ' When the daily salary is at or below the daily limit, the whole captured
                        ' amount is exempt. Otherwise half is exempt up to five times the limit.
                        ' With a limit of 100 and Cap1 of 1200, half is 600 > 500, so 500 is
                        ' exempt and 700 taxable.
                        If mTRABAJADOR.SueldoDiario <= dblLimitExentos Then
                            .Item("10B").Exento = .Item("10B").Total
                            .Item("10B").Gravado = 0
                        Else
                            If .Item("10B").Total / 2 <= dblExe Then
                                .Item("10B").Exento = .Item("10B").Total / 2
                                .Item("10B").Gravado = .Item("10B").Total / 2
                            Else
                                .Item("10B").Exento = dblExe
                                .Item("10B").Gravado = .Item("10B").Total - dblExe
                            End If
                        End If
                        ' Only captured runs add to EX10; EXEN is not touched here.
                        .Item("EX10").Total += .Item("10B").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try

    End Function
    'HORAS EXTRAS DOBLES
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' 10C is only recomputed when captured. Its Total is overwritten,
                        ' replacing anything the main routine added from fixed-hour records.
                        If .Item("10C").Capturado Then
                            ' Cap1 is treated as hours at double the daily salary over 7. Three
                            ' hours at a salary of 350 give 300.
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0

                            Dim dblLimitExentos As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim dblExe As Double = dblLimitExentos * 5
                            If Not .Item("10C").Total = 0 Then
                                ' The exempt rule is the same as 10B's: fully exempt at or below
                                ' the daily limit, otherwise half up to five times the limit.
                                If mTRABAJADOR.SueldoDiario <= dblLimitExentos Then
                                    .Item("10C").Exento = .Item("10C").Total
                                    .Item("10C").Gravado = 0
                                Else
                                    If .Item("10C").Total / 2 <= dblExe Then
                                        .Item("10C").Exento = .Item("10C").Total / 2
                                        .Item("10C").Gravado = .Item("10C").Total / 2
                                    Else
                                        .Item("10C").Exento = dblExe
                                        .Item("10C").Gravado = .Item("10C").Total - dblExe
                                    End If
                                    ' If the exempt amounts already given to 10, 17 and 18
                                    ' together exceed the cap, 10C loses its exemption. For
                                    ' example, 450 + 100 = 550 > 500 makes 10C fully taxable. This
                                    ' check only applies when the salary is above the limit.
                                    Dim descansos As Double = mCONCEPTOS("10").Exento + mCONCEPTOS("17").Exento + mCONCEPTOS("18").Exento
                                    If descansos > dblExe Then
                                        .Item("10C").Exento = 0.0#
                                        .Item("10C").Gravado = .Item("10C").Total
                                    End If
                                End If
                                ' Unlike 10B, the exempt part is added both to EX10 and directly
                                ' to EXEN.
                                .Item("EX10").Total += .Item("10C").Exento
                                .Item("EXEN").Total += .Item("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ' HORAS TRIPLES NEGOCIADA EXENTA EN 50 VECES UMA EN EL MES
    Public Function p_11A_HorasTriplesCapturadas( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '*** Limites de Exento
                    Dim dblLimitExentos As Double = IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dblExe As Double = dblLimitExentos * 5 * 1

                    ' Totaliza cap
                    If .Item("11A").Capturado Then
                        ' The captured amount is taken as fully taxable. Exento is not set here,
                        ' so it keeps its prior value, and nothing changes when 11A is not
                        ' captured.
                        .Item("11A").Total = .Item("11A").Cap1
                        .Item("11A").Gravado = .Item("11A").Cap1 ' de 50VCES UMA ES EXENTO PERO MANUAL 90% SOBR LA HORA DOBLE

                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try


    End Function

#End Region

End Class
