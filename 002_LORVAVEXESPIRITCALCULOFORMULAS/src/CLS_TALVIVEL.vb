' Computes the amounts of numbered concepts held in a CLS_COLLECTION_CONCEPTOS from captured
' quantities (Cap1, Cap2) and the worker's SueldoDiario. Each amount is split into an Exento part
' and a Gravado part, with taxable amounts added into the running "PGR1" concept and exempt
' amounts into "EXEN", so these methods build shared totals rather than stand alone.
' p_10_HORAS_EXTRAS_ groups time-extra entries by week and sends each week through private helpers
' that return a four-slot result: amount, exempt part, taxable part and the running exempt total.
' That running total is passed from call to call so one exempt cap, sized from GetSalarioMinimo_,
' is shared across overtime, holiday and rest-day pay.
Imports System.Math
Imports System.Windows.Forms
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' When the concept is captured, Total is Cap1 days at SueldoDiario plus the fixed Cap2, e.g. 3
    ''' × 200 + 50 = 650. If it is not captured, Total keeps whatever it already held and is still
    ''' added to PGR1. Nothing is exempt, so Gravado equals Total.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1 * (mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                '
                .Item("PGR1").Total += .Item("07").Total

                'EXENTO
                .Item("07").Exento = 0
                '
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            ' Errors are only shown in a message box, and the run carries on with PGR1 possibly
            ' already updated.
            MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_07 but each Cap1 day is worth twice SueldoDiario, e.g. 2 × (200 × 2) + 0 = 800.
    ''' The whole Total is taxable.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                '
                .Item("PGR1").Total += .Item("08").Total

                'EXENTO
                .Item("08").Exento = 0
                '
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits each week's overtime into double and triple hours, then prices double hours, holiday
    ''' days and rest days through helpers. All three share one running exempt amount,
    ''' AcumulaExento. Cap1 values and the totals of 17, 18, EX17 and EX18 are not reset here, so
    ''' they add onto whatever they hold on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim AcumulaExento As Double
        Dim RESULT_01() As Double
        Dim RESULT_02() As Double
        Dim RESULT_03() As Double
        Dim cTiempoExtra As CLS_TIEMPoEXTRA
        Dim col As CLS_TIEMPoEXTRA_COLLECTION
        Dim item As CLS_TIEMPoEXTRA
        Dim nExento As Double
        Dim semana As Integer
        Dim limite As Integer
        Dim mPer As CLS_PERIODO

        ' With no time-extra entries the method jumps past the Try and leaves every concept
        ' untouched, including the resets below.
        If mCONCEPTOSHrs Is Nothing Then GoTo salida

        Try
            mPer = mPERIODO

            'Inicializacion

            With mCONCEPTOS
                ' Only these three totals start from zero, so calling the method twice does not
                ' double them. It still doubles the values that are accumulated with += further
                ' down.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                ' Holds the exempt amount already granted. It is carried across every week and
                ' across the doubles, holiday and rest-day calls, so together they cannot exceed
                ' the cap.
                AcumulaExento = 0
            End With

            ' Temporary per-week accumulators keyed by the week number as a string.
            col = New CLS_TIEMPoEXTRA_COLLECTION

            'PROCESO DE ACOMODAR EN TEMPORAL
            For Each item In mCONCEPTOSHrs
                ' Consecutive entries with the same Semana are summed into the object already
                ' stored under that key. A change of week starts a new object. semana starts at 0,
                ' so the first entry starts a new object unless its week is 0.
                If item.Semana <> semana Then
                    cTiempoExtra = New CLS_TIEMPoEXTRA
                    cTiempoExtra.ClaveConcepto = item.Semana.ToString
                Else
                    cTiempoExtra = col.Item(item.Semana.ToString)
                End If
                With cTiempoExtra
                    .DescansoActuales += item.DescansoActuales
                    .DescansoAnteriores += item.DescansoAnteriores
                    .DescansoTotal += item.DescansoTotal
                    .FestivoActual += item.FestivoActual
                    .FestivoAnteriores += item.FestivoAnteriores
                    .FestivoTotal += item.FestivoTotal
                    .HorasExtraActuales += item.HorasExtraActuales
                    .HorasExtraAnteriores += item.HorasExtraAnteriores
                    .HorasExtraTotales += item.HorasExtraTotales
                End With
                ' The period key and week come from the most recent entry merged into this object.
                cTiempoExtra.ClavePeriodo = item.ClavePeriodo
                cTiempoExtra.Semana = item.Semana

                col.Add(cTiempoExtra)

                semana = item.Semana

            Next


            'CALCULO
            '·····································································
            For Each item In col

                nExento = 1
                ' With nExento = 1 the weekly double-hour limit is 9 hours.
                limite = 9 * nExento

                With item
                    ' Hours up to the limit are paid double and the rest triple, e.g. 12 actual
                    ' hours give 9 double and 3 triple, and 7 give 7 and 0.
                    .HorasExtraDobles += IIf(item.HorasExtraActuales >= limite, limite, item.HorasExtraActuales)
                    .HorasExtraTriples += IIf(item.HorasExtraActuales >= limite, item.HorasExtraActuales - limite, 0)
                End With

                'TIEMPOS EXTRAS
                If Not cTiempoExtra.IsSemanaTrunca Then
                    'Buscando los exentos anteriores
                    RESULT_01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, item.HorasExtraDobles, 0, nExento, AcumulaExento)
                    ' RESULT_01 holds (0) the amount, (1) the exempt part, (2) the taxable part
                    ' for PGR1 and (3) the new running exempt total.
                    With mCONCEPTOS
                        .Item("10").Cap1 += item.HorasExtraDobles
                        .Item("10").Total += RESULT_01(0)
                        .Item("EX10").Total += RESULT_01(1)
                        .Item("PGR1").Total += RESULT_01(2)
                        .Item("10").Exento += RESULT_01(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End With


                    ' Max keeps the running exempt total from moving backwards when a helper
                    ' returns zeros for zero hours.
                    AcumulaExento = Max(AcumulaExento, RESULT_01(3))

                    'Llamado a las Horas Triples

                    RESULT_02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, item.HorasExtraTriples)
                    ' Triple hours are fully taxable. Exento is set to 0 rather than accumulated,
                    ' and the helper's slot 1 is not read.
                    With mCONCEPTOS
                        .Item("11").Cap1 += item.HorasExtraTriples
                        .Item("11").Total += RESULT_02(0)
                        .Item("PGR1").Total += RESULT_02(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End With

                    'FESTIVO 

                    RESULT_02 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, item.FestivoActual, 0, nExento, AcumulaExento)
                    ' Holiday days are priced with the same shared exempt running total, so exempt
                    ' room used by double hours reduces what holidays can exempt.
                    With mCONCEPTOS
                        .Item("17").Cap1 += item.FestivoActual
                        .Item("17").Total += RESULT_02(0)
                        .Item("EX17").Total += RESULT_02(1)
                        .Item("PGR1").Total += RESULT_02(2)
                        .Item("17").Exento += RESULT_02(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                    ' Carries the exempt total forward to the rest-day call.
                    AcumulaExento = Max(AcumulaExento, RESULT_02(3))


                    'DESCANSO
                    RESULT_03 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, item.DescansoActuales, 0, nExento, AcumulaExento)
                    ' Rest days get whatever exempt room the doubles and holiday calls left.
                    With mCONCEPTOS
                        .Item("18").Cap1 += item.DescansoActuales
                        .Item("18").Total += RESULT_03(0)
                        .Item("EX18").Total += RESULT_03(1)
                        .Item("PGR1").Total += RESULT_03(2)
                        .Item("18").Exento += RESULT_03(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With

                    ' Final running exempt total for this week, passed on to the next week's
                    ' calls.
                    AcumulaExento = Max(AcumulaExento, RESULT_03(3))

                End If

            Next

            'ACUMULADO DE EXENTOS
            '·····································································
            With mCONCEPTOS
                ' The exempt sub-totals are added onto EXEN, not assigned, so EXEN keeps amounts
                ' contributed by other concepts.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
' Target of the early exit when there are no time-extra entries.
salida:
    End Function
    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, with the hourly rate taken as
    ''' SueldoDiario / 8, e.g. 400 / 8 × 3 × 3 hours = 450. The amount goes to slot 0 and slot 2
    ''' (taxable). Slots 1 and 3 stay 0, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Four slots (0 to 3) keep the same layout as the other helpers, so the caller can read
        ' index 2.
        Dim ArrResult(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    '
                    ArrResult(0) = (.SueldoDiario / 8 * 3) * Horas
                    '
                    ArrResult(2) = ArrResult(0)
                    ArrResult(2) = ArrResult(0)
                End If
            End With
            ' If an exception is caught the function ends without Return and yields Nothing, so
            ' the caller's indexing then fails into its own Catch.
            Return ArrResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours as SueldoDiario / 8 × 2 per hour. It splits the amount into exempt and
    ''' taxable parts under a cap of five minimum wages per nExentos, counting exempt amounts
    ''' already granted (AcumEx) against that cap. The cap is only computed when Horas is positive,
    ''' otherwise all slots are 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim ArrResult(4) As Double
        Try
            With mTRABAJADOR
                Dim SalMin As Double, ExMonto As Double
                Dim mPer As CLS_PERIODO


                mPer = mPERIODO

                If Horas > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    ' Cap on exempt pay, e.g. a SalMin of 100 with nExentos = 1 gives 500.
                    ExMonto = (SalMin * 5 * nExentos)

                    '
                    ArrResult(0) = (.SueldoDiario / 8 * 2) * Horas

                    ' A worker earning at most the minimum wage gets the whole amount exempt, and
                    ' slot 2 stays 0 before the cap check below.
                    If .SueldoDiario <= SalMin Then
                        ArrResult(1) = ArrResult(0)
                        ArrResult(3) = ArrResult(0)
                    Else
                        ' Above minimum wage, half the amount is exempt up to the cap. For
                        ' example, SueldoDiario 400 and 9 hours give 900, and half of that is 450,
                        ' which is at most 500, so exempt 450 and taxable 450.
                        If ArrResult(0) / 2 <= ExMonto Then
                            ArrResult(1) = ArrResult(0) / 2
                            ArrResult(2) = ArrResult(0) / 2
                            ArrResult(3) = ArrResult(0) / 2
                        Else
                            ArrResult(1) = ExMonto
                            ArrResult(2) = ArrResult(0) - ExMonto
                            ArrResult(3) = ExMonto
                        End If
                    End If

                    'MANEJO DE CASO DE EXENTOS
                    If AcumEx + ArrResult(3) > ExMonto Then
                        'ARREGLO EXENTO
                        ArrResult(1) = ExMonto - AcumEx
                        ' When earlier calls already used exempt room, only what is left of the
                        ' cap is exempt. For example, AcumEx 450 plus 450 exceeds 500, so exempt =
                        ' 50 and taxable = 900 − 50 = 850. A negative remainder is clamped to 0.
                        If ArrResult(1) < 0 Then
                            ArrResult(1) = 0
                        End If
                        ArrResult(2) = ArrResult(0) - ArrResult(1)
                        '
                        ArrResult(3) = ExMonto
                    Else
                        ' Under the cap, slot 3 becomes the updated running total to hand to the
                        ' next call.
                        ArrResult(3) = AcumEx + ArrResult(3)
                    End If
                End If
            End With
            ' On a caught exception nothing is returned, so the result is Nothing.
            Return ArrResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and shared-cap logic as the double-hours helper, but priced per day at twice
    ''' SueldoDiario, e.g. 1.5 days × 400 × 2 = 1200.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim ArrResult(4) As Double
        Try
            With mTRABAJADOR
                Dim SalMin As Double, ExMonto As Double
                Dim mPer As CLS_PERIODO


                mPer = mPERIODO

                If Dias > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    ExMonto = (SalMin * 5 * nExentos)

                    '
                    ArrResult(0) = (.SueldoDiario * 2) * Dias

                    ' At or below minimum wage the whole amount is exempt.
                    If .SueldoDiario <= SalMin Then
                        ArrResult(1) = ArrResult(0)
                        ArrResult(3) = ArrResult(0)
                    Else
                        If ArrResult(0) / 2 <= ExMonto Then
                            ArrResult(1) = ArrResult(0) / 2
                            ArrResult(2) = ArrResult(0) / 2
                            ArrResult(3) = ArrResult(0) / 2
                        Else
                            ArrResult(1) = ExMonto
                            ArrResult(2) = ArrResult(0) - ExMonto
                            ArrResult(3) = ExMonto
                        End If
                    End If

                    'MANEJO DE CASO DE EXENTOS
                    If AcumEx + ArrResult(3) > ExMonto Then
                        'ARREGLO EXENTO
                        ArrResult(1) = ExMonto - AcumEx
                        If ArrResult(1) < 0 Then
                            ArrResult(1) = 0
                        End If
                        '
                        ArrResult(3) = ExMonto
                        ' The taxable part is recomputed from the clamped exempt part, so slot 0
                        ' always equals slot 1 plus slot 2 in this branch.
                        ArrResult(2) = ArrResult(0) - ArrResult(1)
                    Else
                        ArrResult(3) = AcumEx + ArrResult(3)
                    End If
                End If
            End With
            Return ArrResult
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at twice SueldoDiario with the same exempt split as the rest-day helper.
    ''' The difference is that the incoming nExentos is ignored and recomputed from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim ArrResult(4) As Double
        Try
            With mTRABAJADOR
                Dim SalMin As Double, ExMonto As Double
                Dim mPer As CLS_PERIODO

                mPer = mPERIODO

                ' For positive days, nExentos becomes Dias rounded up to whole days, e.g. 1.5 → 2
                ' and 2 → 2. The cap is then five minimum wages per started day, e.g. 1000 with a
                ' SalMin of 100.
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    '
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    '
                    ExMonto = (SalMin * 5 * nExentos)
                    '
                    ArrResult(0) = (.SueldoDiario * 2) * Dias

                    ' Identical split to the other helpers once the cap is known.
                    If .SueldoDiario <= SalMin Then
                        ArrResult(1) = ArrResult(0)
                        ArrResult(3) = ArrResult(0)
                    Else
                        If ArrResult(0) / 2 <= ExMonto Then
                            ArrResult(1) = ArrResult(0) / 2
                            ArrResult(2) = ArrResult(0) / 2
                            ArrResult(3) = ArrResult(0) / 2
                        Else
                            ArrResult(1) = ExMonto
                            ArrResult(2) = ArrResult(0) - ExMonto
                            ArrResult(3) = ExMonto
                        End If
                    End If

                    'MANEJO DE CASO DE EXENTOS
                    If AcumEx + ArrResult(3) > ExMonto Then
                        'ARREGLO EXENTO
                        ArrResult(1) = ExMonto - AcumEx
                        If ArrResult(1) < 0 Then
                            ArrResult(1) = 0
                        End If
                        '
                        ArrResult(3) = ExMonto
                        ArrResult(2) = ArrResult(0) - ArrResult(1)
                    Else
                        ArrResult(3) = AcumEx + ArrResult(3)
                    End If
                End If
            End With
            Return ArrResult
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken directly as the amount rather than as a count of days or hours.
    ''' The whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'CALCULO
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                '
                .Item("PGR1").Total += .Item("10A").Total

                'EXENTO
                .Item("10A").Exento = 0
                '
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is Cap1 days at SueldoDiario only when Cap1 is non-zero. With Cap1 = 0, Total keeps
    ''' its prior value and Cap2 is still added onto it.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    'CALCULO
                    If .Item("12").Cap1 <> 0 Then
                        ' e.g. Cap1 = 2 and SueldoDiario = 300 give 600, and a Cap2 of 100 then
                        ' makes 700.
                        .Item("12").Total = .Item("12").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If

                    ' Cap2 is an amount added to the total, not a day count.
                    .Item("12").Total += .Item("12").Cap2
                    '
                    .Item("PGR1").Total += .Item("12").Total

                    'EXENTO
                    .Item("12").Exento = 0
                    '
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_12: Cap1 days at SueldoDiario when non-zero, plus the amount Cap2, all
    ''' taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    'CALCULO
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If

                    .Item("13").Total += .Item("13").Cap2
                    '
                    .Item("PGR1").Total += .Item("13").Total

                    'EXENTO
                    .Item("13").Exento = 0
                    '
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is read as the taxable amount and Cap2 as the exempt amount, with no wage calculation.
    ''' Each goes straight to its own running total, so Gravado and Exento match the captured
    ''' figures exactly.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Ex As Double, Gr As Double

                'EXENTO
                If .Item("14").Cap1 <> 0 Then
                    Gr = .Item("14").Cap1
                End If
                '
                If .Item("14").Cap2 <> 0 Then
                    Ex = .Item("14").Cap2
                End If
                '
                .Item("14").Total = Gr + Ex
                ' Only the taxable part feeds PGR1, and the exempt part feeds EXEN directly.
                .Item("PGR1").Total += Gr
                .Item("EXEN").Total += Ex

                .Item("14").Exento = Ex
                '
                .Item("14").Gravado = Gr
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at twice SueldoDiario plus Cap2. A captured zero Cap1 sets the base to 0
    ''' before Cap2 is added, and the whole result is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CALCULO
                If .Item("15").Capturado = True Then
                    ' e.g. Cap1 = 1 and SueldoDiario = 300 give 600, and a Cap2 of 0 leaves 600.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                '
                .Item("15").Total += .Item("15").Cap2
                '
                .Item("PGR1").Total += .Item("15").Total

                'EXENTO
                .Item("15").Exento = 0
                '
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_12: Cap1 days at SueldoDiario when non-zero, plus Cap2. With Cap1 = 0 the
    ''' earlier Total is kept and Cap2 is added onto it.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    'CALCULO
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    '
                    .Item("PGR1").Total += .Item("16").Total

                    'EXENTO
                    .Item("16").Exento = 0
                    '
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is assigned as the amount on every call, replacing any earlier Total, and is fully
    ''' taxable. Cap2 is not used.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    .Item("16A").Total = .Item("16A").Cap1

                    '
                    .Item("PGR1").Total += .Item("16A").Total

                    'EXENTO
                    .Item("16A").Exento = 0
                    '
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_16A: Cap1 is the whole amount, fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    .Item("16B").Total = .Item("16B").Cap1

                    '
                    .Item("PGR1").Total += .Item("16B").Total

                    'EXENTO
                    .Item("16B").Exento = 0
                    '
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 days at twice SueldoDiario plus Cap2, and the exempt part is half the Total up
    ''' to a cap of minimum wages. For example, SueldoDiario 400, Cap1 = 1 and Cap2 = 0 give 800;
    ''' half is 400, the cap with a minimum of 100 is 500, so exempt = 400 and taxable = 400.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SueldoMinimo As Double, mPer As CLS_PERIODO

                    mPer = mPERIODO


                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    'CALCULO
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    '
                    .Item("PGR1").Total += .Item("17").Total

                    'FIJA EXENTO
                    .Item("17").Exento = 0
                    ' Fewer than two days allow a cap of five minimum wages; two or more allow
                    ' ten.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > SueldoMinimo * 5 Then
                            .Item("17").Exento = SueldoMinimo * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > SueldoMinimo * 10 Then
                            .Item("17").Exento = SueldoMinimo * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is assigned, not added, so it replaces any value p_10_HORAS_EXTRAS_
                    ' accumulated there.
                    .Item("EX17").Total = .Item("17").Exento
                    '
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as p_17 applied to concept 18: Cap1 days at twice SueldoDiario plus Cap2, with
    ''' half exempt up to five or ten minimum wages.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SueldoMinimo As Double, mPer As CLS_PERIODO

                    mPer = mPERIODO


                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPer)
                    'CALCULO
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    '
                    .Item("PGR1").Total += .Item("18").Total

                    'FIJA EXENTO
                    .Item("18").Exento = 0
                    ' e.g. Cap1 = 2, SueldoDiario 800 and a minimum of 100 give a Total of 3200;
                    ' half is 1600, which is over 10 × 100, so exempt = 1000 and taxable = 2200.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SueldoMinimo * 5 Then
                            .Item("18").Exento = SueldoMinimo * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SueldoMinimo * 10 Then
                            .Item("18").Exento = SueldoMinimo * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    '
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

End Class
