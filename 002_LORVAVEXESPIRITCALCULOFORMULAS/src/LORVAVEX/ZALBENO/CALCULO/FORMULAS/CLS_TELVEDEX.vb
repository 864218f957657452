' Calculates one worker's payroll perception concepts for a period. Each public p_ method reads
' one concept's captured values (Capturado, Cap1 to Cap3) from mCONCEPTOS, sets its Total, adds
' that Total to the PGR1 accumulator and splits it into Exento and Gravado. The overtime method
' groups the time records by week and passes them to private helpers. Each helper returns an array
' of pay, exempt part, taxable part and the week's running exempt amount. The weekly exemption
' limit comes from gPARAMS02.UMA_Diario and is shared by double hours, holidays and rest days.
' Every method catches its own errors and shows them in a message box, so a failed concept can
' leave some fields already changed.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MINETRA_LOGIC.CLS_CONCEPTOPRENOMINA_TRABAJADOR
Imports System.Math

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_TELVEDEX
        Implements I_FORMULARIO

#Region "RECIBO 01 AGUINALDO"

#Region "PERCEPCIONES"

#Region "CONCEPTOS FIJOS"

#Region "23B GRATIFICACION ANUAL"

#End Region

#Region "23C PRIMA VACACIONAL"

#End Region

#End Region

#Region "Concepto 04 Cuartos Extras"

        ''' <summary>
        ''' Prices concept "04" when it is captured: Cap1 units times gPARAMS02.CuartosExtras, plus
        ''' Cap2 as a flat amount. For example, Cap1 2 at a rate of 150 with Cap2 50 gives 350. When
        ''' the concept is not captured, the Total already in the item is kept and still added to
        ''' PGR1.
        ''' </summary>
        Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS
                    If .Item("04").Capturado = True Then
                        .Item("04").Total = 0
                        If .Item("04").Cap1 <> 0 Then
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        End If
                        ' Cap2 is added even when Cap1 is zero, so a flat amount on its own still
                        ' produces a total.
                        .Item("04").Total += .Item("04").Cap2
                    End If
                    ' PGR1 is increased, not assigned, so running this method twice in one
                    ' calculation counts the concept twice.
                    .Item("PGR1").Total += .Item("04").Total
                    ' Exempt is forced to 0, so the whole Total becomes taxable.
                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                End With
            Catch ex As Exception
                ' The error is only shown to the user. The method then returns normally, and any
                ' fields already changed stay changed.
                System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
            End Try

        End Function

#End Region

#Region "Concepto 04A DESPENSA POR CONTRATO"

        ''' <summary>
        ''' Concept "04A" copies the captured Cap1 straight into Total. No wage or rate is applied,
        ''' and the whole amount is taxable.
        ''' </summary>
        Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS
                    If .Item("04A").Capturado = True Then
                        .Item("04A").Total = .Item("04A").Cap1
                    End If
                    .Item("PGR1").Total += .Item("04A").Total
                    .Item("04A").Exento = 0
                    .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_04A_DESPENSA_CONTRATO : " + ex.Message)
            End Try

        End Function

#End Region

#Region "05 DIAS PENDIENTES"

        ''' <summary>
        ''' Pays pending days (concept "05") at the daily wage. A captured day count in DPEND.Cap1
        ''' takes priority. Otherwise the days are worked out from the worker's last movement date.
        ''' </summary>
        Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' Both totals are cleared first, so when neither branch applies, concept 05
                    ' adds 0 to PGR1 instead of a stale value.
                    .Item("DPEND").Total = 0
                    .Item("05").Total = 0
                    If .Item("DPEND").Capturado = True Then
                        Dim dPEND As Double = .Item("DPEND").Cap1
                        .Item("DPEND").Total = dPEND
                        .Item("05").Cap1 = dPEND
                        .Item("05").Total = dPEND * mTRABAJADOR.SueldoDiario
                    Else
                        ' The automatic path applies only to a worker with no perceptions in the
                        ' previous period whose last movement is "A" or "R".
                        If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                            ' It also requires the movement date to fall within the previous
                            ' period's start and end dates, both ends included.
                            If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                ' Counts the days from the movement date to the current period's
                                ' start. For example, a movement on the 10th with a period
                                ' starting on the 16th gives 6 days; at a SueldoDiario of 200 that
                                ' pays 1200.
                                Dim dPEND As Double = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                .Item("DPEND").Total = dPEND
                                .Item("05").Cap1 = dPEND
                                .Item("05").Total = dPEND * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("05").Total
                    .Item("05").Exento = 0
                    .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
            End Try

        End Function

#End Region

#Region "05 DIAS DESCANSO, FESTIVOS Y VACACIONES PENDIENTES PENDIENTES"

        ''' <summary>
        ''' Concept "05A" takes the captured Cap1 as its Total, with no wage applied, and the whole
        ''' amount is taxable.
        ''' </summary>
        Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                With mCONCEPTOS

                    If .Item("05A").Capturado = True Then
                        .Item("05A").Total = .Item("05A").Cap1
                    End If
                    .Item("PGR1").Total += .Item("05A").Total
                    .Item("05A").Exento = 0
                    .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento

                End With

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " + ex.Message)
            End Try
        End Function

#End Region

#Region "Concepto 05B Devolución DIAS DESCUENTO A PAGAR"

        ''' <summary>
        ''' Concept "05B" pays Cap1 days at the daily wage and also adds those days to DPEND.Total.
        ''' p_05_DiasPendientes resets DPEND.Total to 0, so running it after this method would drop
        ''' these days; the calling order matters.
        ''' </summary>
        Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                With mCONCEPTOS

                    If .Item("05B").Capturado = True Then
                        ' A captured zero clears Total. When the concept is not captured, the
                        ' previous Total is kept.
                        If .Item("05B").Cap1 <> 0 Then
                            .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                            .Item("DPEND").Total += .Item("05B").Cap1
                        Else
                            .Item("05B").Total = 0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("05B").Total
                    .Item("05B").Exento = 0
                    .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento

                End With

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("P_05B_DEVOLUCION_DIAS : " + ex.Message)
            End Try
        End Function

#End Region

#Region "Concepto 06 OTRAS: Destajos, Eventuales, Arreglos a Cuadrilla AGUINALDO"

        ''' <summary>
        ''' Does not check Capturado. Total takes the first non-zero value among Cap1, Cap2 and
        ''' Cap3; for example, Cap1 0, Cap2 500 and Cap3 300 give 500. If all three are zero, Total
        ''' is left as it was and still added to PGR1.
        ''' </summary>
        Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                System.Windows.Forms.MessageBox.Show("p_06_DESTAJOS_() : " + ex.Message)
            End Try

        End Function

#End Region

#End Region

#Region "CONCEPTOS MANUALES AGUINALDO INICIO"

#Region "07 Nivelación Puesto"

        ''' <summary>
        ''' Captured days in Cap1 are paid at the daily wage, plus a flat Cap2. For example, 3 days
        ''' at 250 plus 100 gives 850.
        ''' </summary>
        Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    If .Item("07").Capturado = True Then
                        .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                    End If

                    .Item("PGR1").Total += .Item("07").Total
                    .Item("07").Exento = 0
                    .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

                End With

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
            End Try

        End Function

#End Region

#Region "Concepto 08 Descuento Despensa"

        ''' <summary>
        ''' Each Cap1 unit is worth two daily wages, plus a flat Cap2. For example, Cap1 1 at a wage
        ''' of 300 with Cap2 0 gives 600.
        ''' </summary>
        Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS

                    If .Item("08").Capturado = True Then
                        .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                    End If

                    .Item("PGR1").Total += .Item("08").Total
                    .Item("08").Exento = 0
                    .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)

            End Try

        End Function

#End Region

#Region "Concepto 09 Horas NO TRABAJADAS"

        ''' <summary>
        ''' Deducts unworked hours. The hourly rate is the daily wage divided by 8, and the result
        ''' is made negative so it lowers PGR1. For example, a wage of 240 with 3 hours gives 30 × 3
        ''' = 90, stored as -90.
        ''' </summary>
        Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS

                    If .Item("09").Capturado = True Then
                        If .Item("09").Cap1 <> 0 Then
                            .Item("09").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1) * -1
                        Else
                            .Item("09").Total = 0
                        End If
                    End If

                    .Item("PGR1").Total += .Item("09").Total
                    .Item("09").Exento = 0
                    .Item("09").Gravado = .Item("09").Total - .Item("09").Exento

                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_09_HorasNoTrabajadas : " + ex.Message)
            End Try

        End Function

#End Region

#Region "CONCEPTO 10 HORAS EXTRAS AGUINALDO!"

        ''' <summary>
        ''' Works out overtime, holiday and rest-day pay. First it merges the time records into one
        ''' entry per week. Then, for each week entry, it splits the hours into doubles and triples
        ''' and calls the helpers. Each exempt amount is set against a limit of five UMA_Diario,
        ''' which doubles, holidays and rest days use up in that order. At the end the exempt
        ''' amounts are added to EXEN.
        ''' </summary>
        Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

            ' With no time records, nothing is reset or calculated, and items 10, EX10 and 11 keep
            ' their previous values.
            If mCONCEPTOSHrs Is Nothing Then Exit Function

            Try
                With mCONCEPTOS

                    ' Only these Totals are reset. Cap1 and Exento of these items, and of items
                    ' 10C, 17, 18, EX17 and EX18, are increased with += below, so their starting
                    ' values come from the caller.
                    .Item("10").Total = 0 'Horas Extras Dobles
                    .Item("EX10").Total = 0 'Horas Extras Dobles
                    .Item("11").Total = 0 'Horas Extras Triples

                    ' Holds the exempt amount used so far within one week. It is passed to every
                    ' helper and reset when the week number changes.
                    Dim AcumulaExentos As Double = 0

                    Dim TEQ As New CLS_TIEMPoEXTRA_COLLECTION

                    ' Counts the raw time records. The count is later passed as the nExentos
                    ' argument of each helper.
                    Dim cont As Integer = 0
                    Dim nSemanaX As Integer
                    Dim TEx As CLS_TIEMPoEXTRA

                    ' Merges records that share a Semana into one accumulator per week by summing
                    ' the rest-day, holiday and overtime fields. Each record is compared only with
                    ' the one before it, so a week's records merge only when they arrive next to
                    ' each other.
                    For Each tiempo As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        cont += 1
                        ' nSemanaX starts at 0, so the first record with a non-zero week always
                        ' opens a new accumulator.
                        If tiempo.Semana <> nSemanaX Then
                            TEx = New CLS_TIEMPoEXTRA 'con este metemos todo por semana
                            TEx.ClaveConcepto = tiempo.Semana.ToString
                        Else
                            ' The record belongs to the same week as the previous one, so the
                            ' week's accumulator is fetched again by its key, the week number as
                            ' text.
                            TEx = TEQ.Item(tiempo.Semana.ToString)
                        End If

                        With TEx
                            .DescansoActuales += tiempo.DescansoActuales
                            .DescansoAnteriores += tiempo.DescansoAnteriores
                            .DescansoTotal += tiempo.DescansoTotal
                            .FestivoActual += tiempo.FestivoActual
                            .FestivoAnteriores += tiempo.FestivoAnteriores
                            .FestivoTotal += tiempo.FestivoTotal
                            .HorasExtraActuales += tiempo.HorasExtraActuales
                            .HorasExtraAnteriores += tiempo.HorasExtraAnteriores
                            .HorasExtraTotales += tiempo.HorasExtraTotales
                            .HorasExtra_fijas += tiempo.HorasExtra_fijas
                        End With

                        TEx.ClavePeriodo = tiempo.ClavePeriodo
                        TEx.Semana = tiempo.Semana

                        TEQ.Add(TEx)

                        nSemanaX = tiempo.Semana

                    Next

                    nSemanaX = 0

                    Dim nExentos As Double = gPARAMS02.UMA_Diario
                    Dim dExentoHorasDobles As Double

                    For Each tiempo As CLS_TIEMPoEXTRA In TEQ
                        ' Sets the exemption budget, five times UMA_Diario (for example, an UMA of
                        ' 100 gives 500). It is restarted for every week entry and then used up by
                        ' doubles, holidays and rest days in that order.
                        dExentoHorasDobles = nExentos * 5

                        ' AcumulaExentos carries over only between entries of the same week.
                        If tiempo.Semana <> nSemanaX Then
                            AcumulaExentos = 0
                        End If

                        Dim cTEx As Double = cont

                        ' The first 9 extra hours are paid as doubles and the rest as triples. For
                        ' example, 12 hours give 9 doubles and 3 triples; 7 hours give 7 doubles
                        ' and no triples.
                        tiempo.HorasExtraDobles += IIf(tiempo.HorasExtraActuales >= 9, 9, tiempo.HorasExtraActuales)
                        tiempo.HorasExtraTriples += IIf(tiempo.HorasExtraActuales >= 9, tiempo.HorasExtraActuales - 9, 0) 'AQUI LAS TRIPLES

                        If Not TEx.IsSemanaTrunca Then

                            ' The returned array holds pay in (0), the exempt part in (1), the
                            ' taxable part in (2) and the week's running exempt amount in (3).
                            ' Element (3) is added to AcumulaExentos.
                            Dim SDobles As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, tiempo.HorasExtraDobles, 0, cTEx, AcumulaExentos)
                            .Item("10").Cap1 += tiempo.HorasExtraDobles
                            .Item("10").Total += SDobles(0)
                            AcumulaExentos += SDobles(3)
                            ' If the exempt part reaches the remaining budget, only the budget is
                            ' exempt and the budget drops to 0. Otherwise the full exempt part is
                            ' recorded, the taxable part goes to PGR1, and the budget shrinks but
                            ' never below 0.
                            If (SDobles(1) >= dExentoHorasDobles) Then
                                .Item("EX10").Total += dExentoHorasDobles
                                .Item("10").Exento += dExentoHorasDobles
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                dExentoHorasDobles = 0
                            Else
                                .Item("EX10").Total += SDobles(1)
                                .Item("PGR1").Total += SDobles(2)
                                .Item("10").Exento += SDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                dExentoHorasDobles -= SDobles(1)
                                dExentoHorasDobles = IIf(dExentoHorasDobles <= 0, 0, dExentoHorasDobles)
                            End If

                            'Horas Triples*

                            Dim STriples As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, tiempo.HorasExtraTriples)

                            ' Triple hours are fully taxable: Exento is set to 0 and their whole
                            ' pay is added to PGR1.
                            .Item("11").Cap1 += tiempo.HorasExtraTriples
                            .Item("11").Total += STriples(0)
                            .Item("PGR1").Total += STriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            'Festivos

                            Dim SFestivo As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, tiempo.FestivoActual, 0, cTEx, AcumulaExentos)

                            ' Holiday exemption has three cases. If the exempt part is at least
                            ' the remaining budget, only the budget is exempt. If it is smaller
                            ' but positive, it is all exempt and the budget is reduced. If the
                            ' budget is already 0 while the holiday has pay and a positive exempt
                            ' part, 0.01 is recorded as exempt.
                            .Item("17").Cap1 += tiempo.FestivoActual
                            .Item("17").Total += SFestivo(0)
                            AcumulaExentos += SFestivo(3)
                            If SFestivo(1) >= dExentoHorasDobles And dExentoHorasDobles > 0 Then
                                .Item("EX17").Total += dExentoHorasDobles
                                .Item("17").Exento += dExentoHorasDobles
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                dExentoHorasDobles = 0
                            ElseIf SFestivo(1) > 0 And dExentoHorasDobles > 0 And SFestivo(1) < dExentoHorasDobles Then
                                .Item("EX17").Total += SFestivo(1)
                                .Item("17").Exento += SFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                dExentoHorasDobles -= SFestivo(1)
                                dExentoHorasDobles = IIf(dExentoHorasDobles <= 0, 0, dExentoHorasDobles)
                            ElseIf .Item("17").Total <> 0 And SFestivo(1) > 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                dExentoHorasDobles = 0
                            End If

                            'Descanso
                            Dim SDescanso As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, tiempo.DescansoActuales, 0, cTEx, AcumulaExentos)

                            ' Rest days follow the same three-case rule against the same shared
                            ' budget, so whatever doubles and holidays used up is no longer
                            ' available here.
                            .Item("18").Cap1 += tiempo.DescansoActuales
                            .Item("18").Total += SDescanso(0)
                            AcumulaExentos += SDescanso(3)

                            If SDescanso(1) >= dExentoHorasDobles And dExentoHorasDobles > 0 Then
                                .Item("EX18").Total += dExentoHorasDobles
                                .Item("18").Exento += dExentoHorasDobles
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                dExentoHorasDobles = 0
                            ElseIf SDescanso(1) > 0 And dExentoHorasDobles > 0 And SDescanso(1) < dExentoHorasDobles Then
                                .Item("EX18").Total += SDescanso(1)
                                .Item("18").Exento += SDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                dExentoHorasDobles -= SDescanso(1)
                                dExentoHorasDobles = IIf(dExentoHorasDobles <= 0, 0, dExentoHorasDobles)
                            ElseIf .Item("18").Total <> 0 And SDescanso(1) > 0 Then
                                .Item("EX18").Total += 0.01
                                .Item("18").Exento += 0.01
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                dExentoHorasDobles = 0
                            End If

                            ' Fixed overtime hours are booked to item 10C. Their exempt part is
                            ' counted in EX10 and AcumulaExentos but is not taken from
                            ' dExentoHorasDobles.
                            Dim Sfijas As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, tiempo.HorasExtra_fijas, 0, cTEx, AcumulaExentos)
                            .Item("10C").Cap1 += tiempo.HorasExtra_fijas
                            .Item("10C").Total += Sfijas(0)
                            .Item("EX10").Total += Sfijas(1)
                            .Item("10C").Exento += Sfijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            AcumulaExentos += Sfijas(3)

                            ' The week number is recorded only when the entry is processed, so the
                            ' next entry's reset check compares against it.
                            nSemanaX = tiempo.Semana
                        End If

                    Next

                    ' Adds up the overtime, holiday and rest-day exempt amounts in EXEN. EX10
                    ' already includes the exempt part of the fixed hours.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Pays triple hours at the daily wage divided by 8, times 3, times the hours. For example,
        ''' a wage of 240 with 2 hours gives 30 × 3 × 2 = 180. The pay is copied to the taxable slot
        ''' (2), and the exempt slot (1) stays 0. Zero or negative hours return all zeros.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal Horas As Double) As Double()

            ' Declares four slots, indexes 0 to 3, matching how the caller reads the result.
            Dim Sdet(3) As Double
            Try

                With mTRABAJADOR

                    If Horas > 0 Then

                        Sdet(0) = (.SueldoDiario / 8) * 3 * Horas
                        Sdet(2) = Sdet(0)

                        Sdet(2) = Sdet(0)

                    End If
                End With

                Return Sdet

            Catch ex As Exception
                ' After showing the error, the function ends without Return and yields Nothing.
                ' The caller's indexing then fails inside the caller's own Try.
                System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Pays double hours at the daily wage divided by 8, times 2. Half the pay is exempt up to
        ''' five UMA, or all of it when the wage is at most one UMA, and a weekly limit based on
        ''' AcumEx is then applied. For example, a wage of 400, UMA 100 and 4 hours give pay of 400,
        ''' exempt 200, taxable 200, and (3) = 200 when AcumEx is 0. MontoAnterior and nExentos are
        ''' not read.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal Horas As Double, _
                                              ByVal MontoAnterior As Double, _
                                              ByVal nExentos As Integer, _
                                              ByVal AcumEx As Double) As Double()

            ' Five slots are declared, but only indexes 0 to 3 are written. Hours of zero or less
            ' leave every slot at 0.
            Dim Sdet(4) As Double

            Try

                With mTRABAJADOR

                    If Horas > 0 Then


                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        Dim SueldoExento As Double = UMA * 5

                        Sdet(0) = (.SueldoDiario / 8) * 2 * Horas

                        ' When the daily wage is at most one UMA, the whole amount is exempt; (2)
                        ' is set only by the weekly cap below.
                        If .SueldoDiario <= UMA Then
                            Sdet(1) = Sdet(0)
                            Sdet(3) = Sdet(0)
                        ElseIf ((Sdet(0)) / 2) <= SueldoExento Then
                            Sdet(1) = (Sdet(0)) / 2
                            Sdet(2) = (Sdet(0)) / 2
                            Sdet(3) = (Sdet(0)) / 2
                        Else
                            Sdet(1) = SueldoExento
                            Sdet(2) = Sdet(0) - SueldoExento
                            Sdet(3) = SueldoExento
                        End If

                        ' This caps the week's total exemption. For example, with AcumEx at 300
                        ' and 400 more exempt against a cap of 500, only 200 is exempt, the rest
                        ' of the pay goes to (2) and (3) becomes 500. The exempt part never goes
                        ' below 0.
                        If AcumEx + Sdet(3) > SueldoExento Then
                            Sdet(1) = SueldoExento - AcumEx
                            If Sdet(1) < 0 Then
                                Sdet(1) = 0
                            End If
                            Sdet(2) = Sdet(0) - Sdet(1)
                            Sdet(3) = SueldoExento
                        Else
                            ' The returned running amount includes the earlier AcumEx, so the
                            ' caller receives the week's total exempt amount so far.
                            Sdet(3) = AcumEx + Sdet(3)
                        End If

                    End If
                End With

                Return Sdet

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Works like the double-hours helper, but the hourly rate is the daily wage divided by 7.
        ''' For example, a wage of 350 with 3 hours gives 50 × 2 × 3 = 300; with an UMA of 100, 150
        ''' is exempt and 150 is taxable.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal Horas As Double, _
                                              ByVal MontoAnterior As Double, _
                                              ByVal nExentos As Integer, _
                                              ByVal AcumEx As Double) As Double()

            Dim Sdet(4) As Double

            Try

                With mTRABAJADOR

                    If Horas > 0 Then
                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        Dim SueldoExento As Double = UMA * 5


                        Sdet(0) = (.SueldoDiario / 7) * 2 * Horas

                        If .SueldoDiario <= UMA Then
                            Sdet(1) = Sdet(0)
                            Sdet(3) = Sdet(0)
                        ElseIf ((Sdet(0)) / 2) <= SueldoExento Then
                            Sdet(1) = (Sdet(0)) / 2
                            Sdet(2) = (Sdet(0)) / 2
                            Sdet(3) = (Sdet(0)) / 2
                        Else
                            Sdet(1) = SueldoExento
                            Sdet(2) = Sdet(0) - SueldoExento
                            Sdet(3) = SueldoExento
                        End If

                        ' Applies the same weekly limit: the exempt part is cut to what is left of
                        ' SueldoExento after AcumEx, never below 0, and the remainder becomes
                        ' taxable.
                        If AcumEx + Sdet(3) > SueldoExento Then
                            Sdet(1) = SueldoExento - AcumEx
                            If Sdet(1) < 0 Then Sdet(1) = 0
                            Sdet(2) = Sdet(0) - Sdet(1)
                            Sdet(3) = SueldoExento
                        Else
                            Sdet(3) = AcumEx + Sdet(3)
                        End If

                    End If
                End With

                Return Sdet

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Pays rest days at twice the daily wage per day. The limit is five UMA times nExentos,
        ''' and the caller passes its record count there. For example, an UMA of 100 with two
        ''' records gives a limit of 1000; a wage of 300 for 1 day pays 600, of which half, 300, is
        ''' exempt.
        ''' </summary>
        Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Dias As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Double, _
                                                ByVal AcumEx As Double) As Double()

            Dim Sdet(4) As Double

            Try

                With mTRABAJADOR

                    If Dias > 0 Then

                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        Dim SueldoExento As Double = UMA * 5 * nExentos

                        Sdet(0) = (.SueldoDiario * 2) * Dias

                        ' When the wage is at most one UMA, the whole pay is exempt and the
                        ' taxable slot stays 0 unless the weekly limit below cuts the exempt part.
                        If .SueldoDiario <= UMA Then
                            Sdet(1) = Sdet(0)
                            Sdet(3) = Sdet(0)
                        ElseIf ((Sdet(0)) / 2) <= SueldoExento Then
                            Sdet(1) = (Sdet(0)) / 2
                            Sdet(2) = (Sdet(0)) / 2
                            Sdet(3) = (Sdet(0)) / 2
                        Else
                            Sdet(1) = SueldoExento
                            Sdet(2) = Sdet(0) - SueldoExento
                            Sdet(3) = SueldoExento
                        End If

                        ' If the week's exempt amount would pass the limit, the exempt part is cut
                        ' to what is left (at least 0), the rest becomes taxable, and the running
                        ' amount is set to the limit.
                        If AcumEx + Sdet(3) > SueldoExento Then
                            Sdet(1) = SueldoExento - AcumEx
                            If Sdet(1) < 0 Then
                                Sdet(1) = 0
                            End If
                            Sdet(2) = Sdet(0) - Sdet(1)
                            Sdet(3) = SueldoExento
                        Else
                            Sdet(3) = AcumEx + Sdet(3)
                        End If

                    End If
                End With

                Return Sdet

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)

            End Try
        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
