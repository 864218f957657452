' Computes one worker's earnings concepts for a payroll period by reading and writing entries in
' the shared concept collection, keyed by codes such as "01", "DVIG", "PGR1" and "EXEN". Each
' entry carries Capturado, Cap1 to Cap3, Total, Exento and Gravado. A captured value overrides the
' calculated default. The methods pass data through the collection: "DVIG" holds a day count that
' p_01_Sueldo may set and p_02_SeptimoDia reads and increases, so call order matters. "PGR1"
' collects totals from most methods, and "EXEN" collects the exempt overtime amounts. Any
' exception is shown in a MessageBox and not rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Computes the base salary. A captured Cap1 is a day count that also replaces "DVIG". A
    ''' captured Cap2 is a ready amount. Without capture, the days come from "DVIG". For example, 7
    ''' days at SueldoDiario 300 gives Total 2100. The whole amount is taxable.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '*** SE DEBE CAPTURAR EL PERCIBIDO DIARIO A PAGAR TANTO SI SE REGISTRÓ POR INCAPACIDAD  o  INGRESO AL INICIO O EN EL TRANSCURSO DEL PERIODO
                '*** O POR PROVISIONAR VACACIONES
                If .Item("01").Capturado Then
                    ' Cap1 takes priority over Cap2, so when both are captured, Cap2 is ignored.
                    If .Item("01").Cap1 <> 0 Then
                        ' Writing the captured days into "DVIG" lets p_02_SeptimoDia base its
                        ' default on these days.
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ' Cap2 is used as money, not as days, so it is not multiplied and "DVIG" is
                    ' left as it was.
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = CDbl(.Item("01").Cap2)
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    ' The days are copied into Cap1 so the stored concept shows how many days
                    ' produced the Total.
                    .Item("01").Cap1 = CDbl(.Item("DVIG").Total)
                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                End If

                .Item("01").Exento = 0.0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' "PGR1" accumulates with +=, so it must be reset elsewhere before a worker's
                ' concepts are recalculated.
                .Item("PGR1").Total += .Item("01").Total

            End With

        Catch ex As Exception
            ' After the message the function ends without a Return, so like every method here
            ' declared without a return type it yields Nothing to the caller.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day payment. Captured Cap1 is days, and Cap2 or Cap3 is an amount.
    ''' Otherwise the days are derived from "DVIG". Day counts from either path are added back into
    ''' "DVIG", so this must run after p_01_Sueldo and before anything that reads the final day
    ''' count. This method does not add to "PGR1".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Only the day-based capture increases "DVIG". Captured amounts in Cap2 or
                        ' Cap3 leave the day count unchanged.
                        mCONCEPTOS.Item("DVIG").Total += CDbl(.Cap1)
                        .Total = CDbl(.Cap1) * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    Dim SUELDO_ As Object = mCONCEPTOS.Item("DVIG").Total
                    ' The factor is about one sixth. For example, "DVIG" 6 gives Cap1 ≈ 1.0, and
                    ' at SueldoDiario 300 the Total ≈ 300. "DVIG" then grows to ≈ 7.
                    .Cap1 = SUELDO_ * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If

                ' Seventh-day pay is treated as fully taxable, so Gravado equals Total.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes paternity-leave pay. A captured Cap1 is taken directly as the amount. Without
    ''' capture, the days come from "DPXP" and are multiplied by SueldoDiario. For example, 5 days
    ''' at 300 gives 1500. The result is fully taxable and is not added to "PGR1".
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
                        .Total = CDbl(.Cap1)

                    Else
                        .Total = 0
                    End If

                Else

                    ' Cap1 records the "DPXP" days so the stored concept shows the quantity behind
                    ' Total.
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
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the bonus amount. When all three are zero,
    ''' Total keeps whatever value the entry already held, and that value is still added to "PGR1"
    ''' as fully taxable.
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
    ''' Pays extra rooms. Captured Cap1 is a quantity priced at gPARAMS02.CuartosExtras, and Cap2 is
    ''' a fixed amount added on top. For example, Cap1 3 at 25 plus Cap2 10 gives 85.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is zeroed only when the concept is captured. An uncaptured entry keeps its
                ' existing Total, which is still added to "PGR1" below.
                If .Item("04").Capturado Then
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays days pending from the previous period. Captured days in "DPEND" take priority.
    ''' Otherwise, a worker with nothing paid last period and a last movement of "A" or "R" inside
    ''' that period gets the days from that movement to the start of this period. The days go to
    ''' "05".Cap1 and are paid at SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' "DPEND" is reset on each call so a stale count never carries over when neither
                ' branch applies.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                    ' The movement date must fall within the previous period's bounds, inclusive.
                    ' A movement outside them pays nothing here.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' DateDiff with DayOfYear counts calendar days. For example, a movement on
                        ' the 10th and a period starting on the 16th gives 6 days.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after this period's start would give a negative count,
                        ' so it is clamped to zero.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                End If

                ' When neither branch sets "05", its existing Total is still added to "PGR1" as
                ' fully taxable.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the commission amount. When all are zero,
    ''' the prior Total stays and is added to "PGR1" as fully taxable.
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

#Region "HORAS EXTRAS"

    ''' <summary>
    ''' Turns the weekly overtime records into double hours ("10"), triple hours ("11"), holiday pay
    ''' ("17") and rest-day pay ("18"). The helper functions compute the exempt and taxable parts of
    ''' each. The taxable parts go to "PGR1", and the exempt parts, through "EX10", "EX17" and
    ''' "EX18", go to "EXEN". A truncated week uses the figures from earlier periods instead of the
    ''' current ones.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no overtime collection there is nothing to compute, and no concept is touched.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing

        Try
            ' 9 hours is the base, doubled below to an 18-hour limit on hours paid at double rate.
            Const HORAS_EXENTAS As Integer = 9
            With mCONCEPTOS
                ' Only these totals are reset. "17", "18", "EX17", "EX18" and every Cap1
                ' accumulate with +=, so they depend on their values before the call.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                Dim TotalHorasExtr As New CLS_TIEMPoEXTRA
                ' Adds the weekly records into one aggregate so that the limits below apply to the
                ' combined hours and days.
                For Each Semanal As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    With Semanal
                        TotalHorasExtr.DescansoActuales += .DescansoActuales
                        TotalHorasExtr.DescansoAnteriores += .DescansoAnteriores
                        TotalHorasExtr.DescansoTotal += .DescansoTotal

                        TotalHorasExtr.FestivoActual += .FestivoActual
                        TotalHorasExtr.FestivoAnteriores += .FestivoAnteriores
                        TotalHorasExtr.FestivoTotal += .FestivoTotal

                        TotalHorasExtr.HorasExtraActuales += .HorasExtraActuales
                        TotalHorasExtr.HorasExtraAnteriores += .HorasExtraAnteriores
                        TotalHorasExtr.HorasExtraTotales += .HorasExtraTotales

                        TotalHorasExtr.ClavePeriodo = .ClavePeriodo
                        ' The count grows each time a record's Semana differs from the last one
                        ' seen, starting from the new aggregate's initial Semana. Consecutive
                        ' records of the same week therefore count once.
                        TotalHorasExtr.Total += IIf(TotalHorasExtr.Semana <> .Semana, 1, 0) ' condicion es para que no afecte el total de semanas que trabajó
                        TotalHorasExtr.Semana = .Semana
                    End With

                Next

                Dim ASUELDO_MINIM As Double = 0
                Dim Extras As Double
                Dim Gravado As Double
                Dim ArrHrsExtra() As Double
                Dim ArrFestivo() As Double

                ' For example, 22 current hours exceed 18, so 18 are paid double and 4 triple.
                Dim LimiteHorasExtra As Integer = HORAS_EXENTAS * 2
                ' One or more counted weeks doubles the exemption multiplier passed to the
                ' helpers. A count of zero keeps it at 1.
                Dim NumeroExention As Double = IIf(TotalHorasExtr.Total > 0, 2, 1)
                ' The week count has served its purpose, so Total is cleared in the aggregate.
                TotalHorasExtr.Total = 0

                ' IsSemanaTrunca is read from the aggregate, not from any single weekly record.
                If Not TotalHorasExtr.IsSemanaTrunca Then

                    If TotalHorasExtr.HorasExtraActuales > LimiteHorasExtra Then

                        'Horas extra actuales
                        Dim Horas As Double = LimiteHorasExtra
                        ' The helper returns {gross, exempt, taxable}. Only the taxable part
                        ' (index 2) goes to "PGR1", and the exempt part feeds "EX10" and
                        ' "10".Exento.
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, NumeroExention)
                        mCONCEPTOS.Item("10").Cap1 += Horas
                        mCONCEPTOS.Item("10").Total += ArrHrsExtra(0)
                        mCONCEPTOS.Item("EX10").Total += ArrHrsExtra(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrHrsExtra(2)
                        mCONCEPTOS.Item("10").Exento += ArrHrsExtra(1)
                        mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                        '------ Horas Triples
                        Horas = TotalHorasExtr.HorasExtraActuales - LimiteHorasExtra
                        ' A captured "11".Cap1 replaces the computed surplus as the number of
                        ' triple hours.
                        If mCONCEPTOS.Item("11").Cap1 <> 0 Then
                            Horas = mCONCEPTOS.Item("11").Cap1
                        End If
                        ' Triple hours return no exempt part, so "11".Exento is set to 0 and all
                        ' of it is taxable.
                        Dim ArrHrsExtraTripl() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        mCONCEPTOS.Item("11").Cap1 = Horas
                        mCONCEPTOS.Item("11").Total += ArrHrsExtraTripl(0)
                        mCONCEPTOS.Item("PGR1").Total += ArrHrsExtraTripl(2)
                        mCONCEPTOS.Item("11").Exento = 0
                        mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento

                    Else

                        'Horas extra actuales
                        Dim Horas As Double = TotalHorasExtr.HorasExtraActuales
                        ' At or under 18 hours everything is paid double. Triple hours apply only
                        ' when "11".Cap1 is captured.
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, NumeroExention)
                        mCONCEPTOS.Item("10").Cap1 += Horas
                        mCONCEPTOS.Item("10").Total += ArrHrsExtra(0)
                        mCONCEPTOS.Item("EX10").Total += ArrHrsExtra(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrHrsExtra(2)
                        mCONCEPTOS.Item("10").Exento += ArrHrsExtra(1)
                        mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                        '-----HORAS TRIPLES
                        If mCONCEPTOS.Item("11").Cap1 <> 0 Then

                            Dim HORAS_ As Double = mCONCEPTOS.Item("11").Cap1
                            Dim ArrHrsExtraTripl() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HORAS_)
                            mCONCEPTOS.Item("11").Total += ArrHrsExtraTripl(0)
                            mCONCEPTOS.Item("PGR1").Total += ArrHrsExtraTripl(2)
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                        End If
                    End If

                    ' A captured "17".Cap2 fixes the holiday amount. The exempt part is still
                    ' computed from FestivoActual, so Gravado can come out below the captured
                    ' amount.
                    If mCONCEPTOS.Item("17").Cap2 <> 0 Then

                        'Festivos actuales
                        Dim FESTIVO_ As Double = TotalHorasExtr.FestivoActual
                        ' ArrHrsExtra is assigned in both branches above, so its exempt value is
                        ' always available here, though SUB_FESTIVO_ does not read that argument.
                        ArrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FESTIVO_, ArrHrsExtra(1), NumeroExention)
                        mCONCEPTOS.Item("17").Total = CDbl(mCONCEPTOS.Item("17").Cap2)
                        mCONCEPTOS.Item("EX17").Total += ArrFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrFestivo(2)
                        mCONCEPTOS.Item("17").Exento += ArrFestivo(1)
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                    Else

                        'Festivos actuales
                        Dim FESTIVO_ As Double = TotalHorasExtr.FestivoActual
                        ArrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FESTIVO_, ArrHrsExtra(1), NumeroExention)
                        mCONCEPTOS.Item("17").Cap1 += FESTIVO_
                        mCONCEPTOS.Item("17").Total += ArrFestivo(0)
                        mCONCEPTOS.Item("EX17").Total += ArrFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrFestivo(2)
                        mCONCEPTOS.Item("17").Exento += ArrFestivo(1)
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                    End If

                    'Descanso Actual
                    Dim DESCANSO_ As Double = TotalHorasExtr.DescansoActuales
                    ' The exempt amounts of overtime and holidays are passed as the prior amount,
                    ' and rest days then follow the same exempt and taxable split.
                    Dim ArrDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DESCANSO_, ArrHrsExtra(1) + ArrFestivo(1), NumeroExention)
                    mCONCEPTOS.Item("18").Cap1 += DESCANSO_
                    mCONCEPTOS.Item("18").Total += ArrDescanso(0)
                    mCONCEPTOS.Item("EX18").Total += ArrDescanso(1)
                    mCONCEPTOS.Item("PGR1").Total += ArrDescanso(2)
                    mCONCEPTOS.Item("18").Exento += ArrDescanso(1)
                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento

                Else

                    ' use to do periodo trunco double payment
                    If TotalHorasExtr.HorasExtraAnteriores > LimiteHorasExtra Then

                        'Horas extra actuales
                        Dim Horas As Double = LimiteHorasExtra
                        ' The first call's results are kept in the locals. The second call passes
                        ' the first call's exempt amount as MontoAnterior, and the helper does not
                        ' read it, so both calls return the same figures.
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, NumeroExention)
                        ASUELDO_MINIM = ArrHrsExtra(0)
                        Extras = ArrHrsExtra(1)
                        Gravado = ArrHrsExtra(2)
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, Extras, NumeroExention)
                        mCONCEPTOS.Item("10").Cap1 += Horas
                        mCONCEPTOS.Item("10").Total += ArrHrsExtra(0)
                        mCONCEPTOS.Item("EX10").Total += ArrHrsExtra(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrHrsExtra(2)

                        'Horas triples
                        Horas = TotalHorasExtr.HorasExtraAnteriores - LimiteHorasExtra
                        ' In the truncated case, triple hours are computed into locals only and no
                        ' concept is updated with them.
                        Dim ArrHrsExtraTripl() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        Dim ASUELDO_MINIM_ As Double = ArrHrsExtraTripl(0)
                        Dim EXT As Double = ArrHrsExtraTripl(1)
                        Dim GRVX As Double = ArrHrsExtraTripl(2)

                    Else

                        'Horas extra actuales
                        Dim Horas As Double = TotalHorasExtr.HorasExtraAnteriores
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, NumeroExention)
                        ASUELDO_MINIM = ArrHrsExtra(0)
                        Extras = ArrHrsExtra(1)
                        Gravado = ArrHrsExtra(2)
                        ArrHrsExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, Extras, NumeroExention)
                        mCONCEPTOS.Item("10").Cap1 += Horas
                        mCONCEPTOS.Item("10").Total += ArrHrsExtra(0)
                        mCONCEPTOS.Item("EX10").Total += ArrHrsExtra(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrHrsExtra(2)

                    End If

                    'Festivos actuales
                    If mCONCEPTOS.Item("17").Cap2 <> 0 Then
                        ' In the truncated case, a captured "17".Cap2 sets Total without computing
                        ' any exempt holiday amount.
                        mCONCEPTOS.Item("17").Total = CDbl(mCONCEPTOS.Item("17").Cap2)
                    Else


                        Dim FESTIVO_ As Double = TotalHorasExtr.FestivoAnteriores
                        ArrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FESTIVO_, ArrHrsExtra(1), NumeroExention)
                        ASUELDO_MINIM = ArrFestivo(0)
                        Extras = ArrFestivo(1)
                        Gravado = ArrFestivo(2)
                        ' The second call passes the first call's gross amount. The helper's
                        ' output does not depend on that argument.
                        ArrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FESTIVO_, ASUELDO_MINIM, NumeroExention)
                        mCONCEPTOS.Item("17").Cap1 += FESTIVO_
                        mCONCEPTOS.Item("17").Total += ArrFestivo(0)
                        mCONCEPTOS.Item("EX17").Total += ArrFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += ArrFestivo(2)

                    End If

                    'Descanso Actual
                    Dim DESCANSO_ As Double = TotalHorasExtr.DescansoAnteriores
                    Dim ArrDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DESCANSO_, ArrHrsExtra(1) + ArrFestivo(1), NumeroExention)
                    ASUELDO_MINIM = ArrDescanso(0)
                    Extras = ArrDescanso(1)
                    Gravado = ArrDescanso(2)
                    ' The same two-call pattern as for holidays: the second call's result is the
                    ' one written to "18" and "PGR1".
                    ArrDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DESCANSO_, ASUELDO_MINIM, NumeroExention)
                    mCONCEPTOS.Item("18").Cap1 += DESCANSO_
                    mCONCEPTOS.Item("18").Total += ArrDescanso(0)
                    mCONCEPTOS.Item("EX18").Total += ArrDescanso(1)
                    mCONCEPTOS.Item("PGR1").Total += ArrDescanso(2)

                End If

                ' "EXEN" receives the whole current values of "EX10", "EX17" and "EX18". Because
                ' "EX17" and "EX18" are not reset at the start, they include any value held before
                ' the call.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours as SueldoDiario / 8 per hour times 3, with nothing exempt. For example,
    ''' SueldoDiario 400 and 4 hours gives 50 × 3 × 4 = 600. It returns {gross, 0, taxable = gross,
    ''' 0}.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' New Double(3) creates indices 0 to 3. Callers use index 0 for gross, 1 for exempt and 2
        ' for taxable, and index 3 stays 0.
        Dim RES() As Double = New Double(3) {}
        Try


            With mTRABAJADOR

                If Horas > 0 Then
                    'Monto sin Exento
                    RES(0) = .SueldoDiario / 8 * 3 * Horas
                    ' Zero or negative hours skip this block and return all zeros.
                    RES(2) = RES(0)
                    RES(2) = RES(0)
                End If


            End With
            Return RES
        Catch ex As Exception
            ' On an exception the function ends without a Return and yields Nothing, and callers
            ' indexing the result would then fail.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours as SueldoDiario / 8 × 2 per hour and splits the result into exempt and
    ''' taxable parts. The split depends on the value from GetSalarioMinimo_ and on the multiplier
    ''' nExentos. MontoAnterior is accepted but not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer) As Double()
        Dim RES() As Double = New Double(3) {}
        Try

            With mTRABAJADOR
                Dim vSTD As Double
                Dim vExen As Double
                If Horas > 0 Then

                    vSTD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    '*** ACTUALMENTE A TODO EMPLEADO QUE SE LE DEBA PAGAR HORAS DOBLES SE LE CONSIDERA EXENTO PARA EL PAGO DE SS
                    vExen = vSTD * 5 * nExentos

                    'Monto sin Exento
                    RES(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A daily wage at or below the GetSalarioMinimo_ value makes the whole amount
                    ' exempt, and the taxable part stays 0.
                    If (.SueldoDiario <= vSTD) Then
                        RES(1) = RES(0)
                    Else
                        ' Otherwise half the amount is exempt up to the cap. For example,
                        ' SueldoDiario 400 and 18 hours gives 1800, and half is 900. With cap 1000
                        ' that is 900 exempt and 900 taxable. With cap 500 it is 500 exempt and
                        ' 1300 taxable.
                        If (RES(0) / 2 <= vExen) Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                        Else
                            RES(1) = vExen
                            RES(2) = RES(0) - vExen
                        End If
                    End If

                End If

            End With
            Return RES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at twice the daily wage per day. It then applies the same exempt and
    ''' taxable split as double overtime, with the cap set to 5 times the GetSalarioMinimo_ value
    ''' times nExentos. MontoAnterior is not read.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal Dias As Double,
                                        ByVal MontoAnterior As Double,
                                        ByVal nExentos As Double) As Double()

        Dim RES() As Double = New Double(3) {}
        Dim vSTD As Double
        Dim vExen As Double
        Try

            With mTRABAJADOR

                If Dias > 0 Then

                    vSTD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    vExen = vSTD * 5 * nExentos

                    'Monto sin Exento
                    RES(0) = .SueldoDiario * 2 * Dias

                    ' For example, 2 days at SueldoDiario 400 gives 1600, and half is 800. With
                    ' cap 500 that is 500 exempt and 1100 taxable.
                    If (.SueldoDiario <= vSTD) Then
                        RES(1) = RES(0)
                    Else
                        If (RES(0) / 2 <= vExen) Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                        Else
                            RES(1) = vExen
                            RES(2) = RES(0) - vExen
                        End If
                    End If

                End If

            End With

            Return RES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices holidays at twice the daily wage per day with the same split. The caller's nExentos
    ''' is replaced by the day count rounded up, so the cap grows with each started holiday day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal Dias As Double,
                                    ByVal MontoAnterior As Double,
                                    ByVal nExentos As Double) As Double()

        Dim RES() As Double = New Double(3) {}
        Dim vSTD As Double
        Dim vExen As Double
        Try

            With mTRABAJADOR

                If Dias > 0 Then

                    vSTD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    '*** ACTUALMENTE A TODO EMPLEADO QUE SE LE DEBA PAGAR FIESTAS OFICIALES SE LE CONSIDERA EXENTO PARA EL PAGO DE SS
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    vExen = vSTD * 5 * nExentos

                    ' For example, 1.5 days at SueldoDiario 400 gives 1200. Half of it, 600, is
                    ' under a cap of 1000, so 600 is exempt and 600 taxable.
                    RES(0) = .SueldoDiario * 2 * Dias

                    If (.SueldoDiario <= vSTD) Then
                        RES(1) = RES(0)
                    Else
                        If (RES(0) / 2 <= vExen) Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                        Else
                            RES(1) = vExen
                            RES(2) = RES(0) - vExen
                        End If
                    End If

                End If

            End With

            Return RES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the salary advance and adds it to "PGR1" as
    ''' fully taxable. When all three are zero, the existing Total is kept and added. The declared
    ''' Object result is never assigned, so the caller gets Nothing.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
End Class
