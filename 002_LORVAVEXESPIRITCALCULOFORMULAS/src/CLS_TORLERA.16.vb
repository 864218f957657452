' Computes a set of payroll perception concepts by reading and writing entries of a shared concept
' collection keyed by string codes, each entry carrying Capturado, Cap1, Total, Exento and
' Gravado. The simple methods let a captured Cap1 set a concept's total, fix its exempt and
' taxable split, and add taxable amounts onto whatever the accumulators PGR1 or PGR2 already hold.
' Running a method twice therefore adds twice. The overtime method groups time records by week and
' splits hours into doubles and triples. It then calls private helpers that return arrays of
' total, exempt share, taxable share and running exempt amount, spending one weekly exempt
' allowance in a fixed order on doubles, festivo, descanso and fixed hours before summing the
' exempt buckets into EXEN. Each method shows an exception in a message box and carries on, so
' writes made before the error stay in place.
Partial Public Class CLS_TORLERA 
#Region "PERCEPCIONES"
    ''' <summary>
    ''' Turns a captured number of pending days into money for concept 05, keeping the day count in
    ''' DPEND and in 05.Cap1. Example: Cap1 of 3 with a SueldoDiario of 400 gives DPEND.Total 3 and
    ''' 05.Total 1200.
    ''' </summary>
    Function p_05_DiasPendientes( _
                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )

        '=====================================================================================
        Try

            With mCONCEPTOS
                '05 DIAS PENDIENTES (NO ES RECURRENTE)
                .Item("DPEND").Total = 0
                ' The capture flag and a nonzero Cap1 are both needed; otherwise only DPEND is
                ' zeroed and 05.Total and 05.Cap1 keep the values they already had.
                If .Item("DPEND").Capturado Then
                    'CAPTURADOS
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' PGR1 receives 05.Total on every run, including a value the block above did not
                ' set.
                .Item("PGR1").Total += .Item("05").Total


                '05 EXENTO
                '---------
                .Item("05").Exento = 0
                ' Exento is fixed at 0, so the whole amount is taxable and Gravado equals Total.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            ' After the message, execution goes on to the return, so concepts already written by
            ' this call keep their new values.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

        ' The function has no declared return type and always yields Nothing; its whole effect is
        ' in the collection entries.
        Return Nothing
    End Function
    ''' <summary>
    ''' Sets concept 06 from its captured Cap1 and treats the full amount as exempt; unlike 05, 07
    ''' and 08 it adds nothing to PGR1.
    ''' </summary>
    Function p_06_RembolsoInfonavit( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                          )

        '=====================================================================================
        Try

            With mCONCEPTOS
                '06 REMBOLSO INFONAVIT (NO ES RECURRENTE)
                '                           PUEDE SER 1 O VARIOS

                If .Item("06").Capturado Then
                    ' Without a capture, Total keeps whatever it already held, and that value is
                    ' what becomes exempt below.
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exento takes the full total and Gravado is forced to 0, so this concept never
                ' contributes a taxable amount.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the captured amount of concept 07 into its total, adds it to PGR1 and marks it fully
    ''' taxable.
    ''' </summary>
    Function p_07_CompensacionRET( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )

        '=====================================================================================
        Try

            With mCONCEPTOS
                '07 COMPENSACION RET (NO ES RECURRENTE)
                If .Item("07").Capturado Then _
                .Item("07").Total = .Item("07").Cap1

                ' Runs whether or not the concept was captured, so an uncaptured 07 adds its
                ' existing Total to PGR1.
                .Item("PGR1").Total += .Item("07").Total


                '07 EXENTO
                '------------
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Follows the same steps as concept 07 for concept 08: captured Cap1 becomes Total, Total is
    ''' added to PGR1, and the amount is fully taxable.
    ''' </summary>
    Function p_08_CompensacionEXT( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                          )

        '=====================================================================================
        Try

            With mCONCEPTOS
                '08 EXTRAORDINARIA (NO ES RECURRENTE)
                '                           base para lo
                '                               AGUINALDO, VAC PROP
                If .Item("08").Capturado Then _
                .Item("08").Total = .Item("08").Cap1

                ' Added whether or not 08 was captured.
                .Item("PGR1").Total += .Item("08").Total

                '08 EXENTO
                '----------
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Computes concept 08A either from its captured Cap1 or, when not captured, as sixteen daily
    ''' units minus concept 31's total, floored at zero. The result goes into PGR2 rather than PGR1.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )

        '=====================================================================================
        Try

            With mCONCEPTOS
                ' Reset first, so an uncaptured 08A with a zero concept 31 ends at 0 instead of
                ' carrying an earlier value.
                .Item("08A").Total = 0
                Dim _Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                ' LoadKardexBasico is called on every run, captured or not, before the branch
                ' below.
                _Trabajador.LoadKardexBasico()


                ' A captured value wins over the computed one, even when Cap1 is zero.
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    '-- CALCULO DEL TRABAJADOR AUTORIZADOD  
                    Dim SalarioMinimoArea As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a daily unit of 200 gives 3200. If 31 is 2500, 08A is 700. If 31
                    ' exceeds 3200, 08A is 0.
                    Dim SalarioMinimoMes As Double = SalarioMinimoArea * 16

                    '--SI ES TRABAJADOR AUTORIZADO
                    If .Item("31").Total <> 0 Then
                        ' Reached only when concept 31 is nonzero, so a worker with no 31 amount
                        ' gets no computed 08A.
                        .Item("08A").Total = SalarioMinimoMes - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If         '--Trabajadores IMSS
                End If

                ' Accumulated into PGR2 and, with Exento fixed at 0 below, fully taxable.
                .Item("PGR2").Total += .Item("08A").Total
                '08 EXENTO
                '----------
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace the whole calculation. Aggregates the overtime
    ''' records by week, splits each week's hours into doubles and triples, and prices doubles (10),
    ''' triples (11), festivo (17), descanso (18) and fixed hours (10C) against a shared weekly
    ''' exempt allowance.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                          )

        '=====================================================================================
        If mCONCEPTOSHrs Is Nothing Then Return Nothing

        Try

            ' The outer With blocks on the period and worker are shadowed by the inner one, so
            ' every .Item below refers to mCONCEPTOS; the period and worker are used by name.
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        '   10 HORAS EXTRAS = 300% (NO ES RECURRENTE)

                        '--CONCEPTO 10  HRS EXTRAS DOBLES 
                        '--------------------------------------
                        .Item("10").Total = 0
                        ' EX10 is reset because both doubles and fixed hours book their exempt
                        ' share into it. EX17, EX18, 17, 18, 10C and the Exento fields of 10, 17,
                        ' 18 and 10C are not reset here and receive additions on top of their
                        ' current values.
                        .Item("EX10").Total = 0       '--Excento
                        '--CONCEPTO 11  HRS EXTRAS TRIPLES
                        '--------------------------------------
                        .Item("11").Total = 0

                        Dim ExActual As Double
                        Dim ExHoy As Double
                        Dim AcumEx As Double
                        ' Running exempt amount within one week, passed to the helpers and cleared
                        ' when the week changes.
                        AcumEx = 0
                        Dim nExentos As Integer
                        Dim Gravado As Double
                        Dim Resta As Double
                        Dim TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
                        ' Holds one aggregated record per week, keyed by the week number as text.
                        TiempoExtra = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim TE As CLS_TIEMPoEXTRA
                        Dim itx As Int32
                        ' Ends as the count of raw records, not of weeks; it is later passed to
                        ' the helpers as their nExentos argument.
                        itx = 0
                        'hay un proceos anterior donde se mide la  cantidad de exento total
                        '-----------------------------------------------------------------------

                        '---como puede haber dos numeros de semana de las horas extras se filtra y
                        '---se suman 
                        '----------------------------------------------------------------------------
                        Dim SemanaAnterior As Integer
                        SemanaAnterior = 0

                        ' A record is compared only with the one before it, so records of the same
                        ' week are merged only when they are adjacent in the input.
                        For Each Conc As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            itx += 1

                            With TiempoExtra

                                ' A change of week starts a new aggregate; otherwise the aggregate
                                ' for that week is fetched from TiempoExtra by its key and
                                ' accumulated into.
                                If Conc.Semana <> SemanaAnterior Then _
                                TE = New CLS_TIEMPoEXTRA With {.ClaveConcepto = Conc.Semana.ToString} _
                                Else _
                                TE = TiempoExtra.Item(Conc.Semana.ToString())

                                With TE
                                    '---DESCANSOS---
                                    .DescansoActuales += Conc.DescansoActuales
                                    .DescansoAnteriores += Conc.DescansoAnteriores
                                    .DescansoTotal += Conc.DescansoTotal

                                    '---FESTIVOS-----
                                    .FestivoActual += Conc.FestivoActual
                                    .FestivoAnteriores += Conc.FestivoAnteriores
                                    .FestivoTotal += Conc.FestivoTotal

                                    '---HORAS EXTRAS--
                                    .HorasExtraActuales += Conc.HorasExtraActuales
                                    .HorasExtraAnteriores += Conc.HorasExtraAnteriores
                                    .HorasExtraTotales += Conc.HorasExtraTotales
                                    '--- HORAS FIJAS ---
                                    .HorasExtra_fijas += Conc.HorasExtra_fijas
                                End With

                                TE.ClavePeriodo = Conc.ClavePeriodo
                                TE.Semana = Conc.Semana
                                TiempoExtra.Add(TE)
                            End With

                            ' Remembered so the next record can be compared with this one.
                            SemanaAnterior = Conc.Semana
                        Next

                        ' Cleared so the pricing loop treats its first week as a new week and
                        ' resets AcumEx.
                        SemanaAnterior = 0


                        ' The unit for the weekly allowance follows concept 10's Exento_UMA flag,
                        ' using UMA_Diario when set and SalarioMinimoDf otherwise; the festivo,
                        ' descanso and fixed helpers use their own concept's flag for their
                        ' internal caps.
                        Dim SueldoDiario As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SueldoHrs As Double



                        For Each Conc As CLS_TIEMPoEXTRA In TiempoExtra

                            ' The weekly allowance SueldoHrs is rebuilt for each aggregated week
                            ' as the unit times 10 when the period category starts with "Q",
                            ' otherwise times 5. Example: a unit of 100 gives 1000 or 500.
                            Dim _Dias As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            SueldoHrs = SueldoDiario * _Dias

                            ' AcumEx is cleared when a new week starts.
                            If Conc.Semana <> SemanaAnterior Then
                                AcumEx = 0
                            End If
                            ' ExActual carries the raw record count, which the descanso helper
                            ' multiplies into its cap.
                            ExActual = itx
                            '--DOBLES Y TRIPLES
                            Dim _exentasDobleTriples As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Threshold is 18 hours for a "Q" category, otherwise 9.
                            nExentos = _exentasDobleTriples
                            ' Hours up to the threshold become doubles and the remainder becomes
                            ' triples. Example: threshold 9 and 12 actual hours add 9 doubles and
                            ' 3 triples; threshold 18 and the same 12 hours add 12 doubles and no
                            ' triples.
                            Conc.HorasExtraDobles += IIf(Conc.HorasExtraActuales >= nExentos, nExentos, Conc.HorasExtraActuales)
                            Conc.HorasExtraTriples += IIf(Conc.HorasExtraActuales >= nExentos, Conc.HorasExtraActuales - nExentos, 0)


                            '------------------------------------------------------------------------


                            If Not TE.IsSemanaTrunca Then
                                'DOBLE
                                Dim ResD As Double()

                                ' The helper returns total pay in index 0, the exempt share in 1,
                                ' the taxable share in 2 and a running exempt accumulator in 3;
                                ' the local named Gravado takes index 1.
                                ResD = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Conc.HorasExtraDobles, 0, ExActual, AcumEx, .Item("10").Exento_UMA)
                                ' Cap1 accumulates hours across weeks, while Total accumulates
                                ' money.
                                .Item("10").Cap1 += Conc.HorasExtraDobles
                                .Item("10").Total += ResD(0)       '--Total
                                ' The accumulator carries into the festivo, descanso and fixed
                                ' helper calls that follow for the same week.
                                AcumEx += ResD(3)     '--acumulador para que pueda ser mayor a 9
                                Gravado = ResD(1)     '--gravado

                                '--DETERMINA MONTO EXCENTO

                                If Gravado >= SueldoHrs Then
                                    .Item("EX10").Total += (SueldoHrs)
                                    .Item("PGR1").Total += (ResD(0) - SueldoHrs)
                                    .Item("10").Exento += (SueldoHrs)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SueldoHrs = 0
                                Else
                                    ' Otherwise the full share is exempt and the allowance shrinks
                                    ' by it. Example: an allowance of 500 and a share of 300 leave
                                    ' 200 for festivo, descanso and fixed hours.
                                    .Item("EX10").Total += (ResD(1))
                                    ' PGR1 receives the taxable share of the doubles.
                                    .Item("PGR1").Total += (ResD(2))
                                    .Item("10").Exento += (ResD(1))
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SueldoHrs = SueldoHrs - ResD(1)
                                    ' Clamped so later comparisons never see a negative allowance.
                                    SueldoHrs = IIf(SueldoHrs <= 0, 0, SueldoHrs)
                                End If

                                'TRIPLE
                                Dim ResT As Double()

                                ' Triples have no exempt share; the helper puts the full amount
                                ' into index 2.
                                ResT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Conc.HorasExtraTriples)

                                .Item("11").Cap1 += Conc.HorasExtraTriples
                                .Item("11").Total += ResT(0)       '--Total
                                'GRAVADAS
                                .Item("PGR1").Total += (ResT(2))
                                ' Exento is reset on each week and Gravado then equals the running
                                ' Total, so all triple pay is taxable.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                Dim Res As Double()
                                ' Festivo pay uses the same result layout: index 0 as total, index
                                ' 1 compared with the remaining allowance, and index 3 added to
                                ' AcumEx.
                                Res = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Conc.FestivoActual, 0, ExActual, AcumEx, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Conc.FestivoActual
                                ' Festivo, descanso and fixed amounts are not added to PGR1
                                ' anywhere in this method.
                                .Item("17").Total += Res(0)       '--Total
                                AcumEx += Res(3)     '--acumulador para que pueda ser mayor a 9
                                Gravado = Res(1)     '--gravado

                                ' With allowance left and a share at least as large, the remaining
                                ' allowance becomes exempt and is used up; with no allowance left,
                                ' nothing more is exempt.
                                If Gravado >= SueldoHrs Then
                                    If SueldoHrs > 0 Then
                                        .Item("EX17").Total += (SueldoHrs)
                                        .Item("17").Exento += (SueldoHrs)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SueldoHrs = 0
                                    Else
                                        ' A nonzero festivo total with no allowance left keeps its
                                        ' earlier Exento, and Gravado becomes the remainder.
                                        If .Item("17").Total <> 0 Then
                                            .Item("EX17").Total += (0)
                                            .Item("17").Exento += (0)
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            SueldoHrs = 0
                                        End If
                                    End If
                                Else
                                    If Gravado <> 0 Then
                                        ' A share below the allowance is exempt in full and
                                        ' reduces what is left for descanso and fixed hours.
                                        .Item("EX17").Total += (Gravado)
                                        .Item("17").Exento += (Gravado)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SueldoHrs = SueldoHrs - Gravado
                                        SueldoHrs = IIf(SueldoHrs <= 0, 0, SueldoHrs)
                                    ElseIf .Item("17").Total <> 0 And Gravado > 0 Then
                                        .Item("EX17").Total += (0)
                                        .Item("17").Exento += (0)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SueldoHrs = 0
                                    End If
                                End If

                                'DESCANSOS
                                Dim ResX As Double()
                                ' Descanso pay uses the same result layout; inside the helper its
                                ' cap scales with ExActual.
                                ResX = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Conc.DescansoActuales, 0, ExActual, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Conc.DescansoActuales
                                .Item("18").Total += ResX(0)       '--Total
                                AcumEx += ResX(3)     '--acumulador para que pueda ser mayor a 9
                                Gravado = ResX(1)     '--gravado

                                ' A share at least as large as a positive allowance uses up the
                                ' allowance as exempt.
                                If Gravado >= SueldoHrs And SueldoHrs > 0 Then
                                    .Item("EX18").Total += (SueldoHrs)
                                    .Item("18").Exento += (SueldoHrs)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SueldoHrs = 0
                                ElseIf Gravado > 0 And SueldoHrs > 0 And Gravado < SueldoHrs Then
                                    ' A positive share below the allowance is exempt in full and
                                    ' reduces the allowance.
                                    .Item("EX18").Total += (ResX(1))
                                    .Item("18").Exento += (ResX(1))
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SueldoHrs -= ResX(1)
                                    SueldoHrs = IIf(SueldoHrs <= 0, 0, SueldoHrs)
                                ' Reached when no allowance remains or the share is 0. A nonzero
                                ' descanso total then only refreshes Gravado and clears the
                                ' allowance. Example: allowance 200, share 0 and total 300 leave
                                ' nothing for fixed hours.
                                ElseIf .Item("18").Total <> 0 And Gravado >= 0 Then
                                    .Item("EX18").Total += (0)
                                    .Item("18").Exento += (0)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SueldoHrs = 0
                                End If


                                'FIJAS
                                Dim ResF As Double()
                                ' Fixed hours book their exempt part in EX10, alongside the
                                ' doubles.
                                ResF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Conc.HorasExtra_fijas, 0, ExActual, AcumEx, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += Conc.HorasExtra_fijas
                                .Item("10C").Total += ResF(0)       '--Total
                                ' Here AcumEx receives index 1, the exempt share, while the other
                                ' groups add index 3.
                                AcumEx += ResF(1)    '--acumulador para que pueda ser mayor a 9
                                'GRAVADAS
                                Gravado = ResF(1)

                                ' Same three-way allocation as descanso, applied to 10C.
                                If Gravado >= SueldoHrs And SueldoHrs > 0 Then
                                    .Item("EX10").Total += (SueldoHrs)
                                    .Item("10C").Exento += (SueldoHrs)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoHrs = 0
                                ElseIf Gravado > 0 And SueldoHrs > 0 And Gravado < SueldoHrs Then
                                    .Item("EX10").Total += (ResF(1))
                                    .Item("10C").Exento += (ResF(1))
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoHrs -= ResF(1)
                                    SueldoHrs = IIf(SueldoHrs <= 0, 0, SueldoHrs)
                                ElseIf .Item("10C").Total <> 0 And Gravado >= 0 Then
                                    .Item("EX10").Total += (0)
                                    .Item("10C").Exento += (0)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoHrs = 0
                                End If

                                'FIN

                                SemanaAnterior = Conc.Semana
                            End If

                        Next

                        '==acumula los excentos de los conceptos por separado===================================================='
                        .Item("EXEN").Total += .Item("EX10").Total      '--acumula haber excentos
                        ' EXEN receives the exempt buckets once, after every week; EX17 and EX18
                        ' enter with whatever they held before this call.
                        .Item("EXEN").Total += .Item("EX17").Total      '--acumula haber excentos
                        .Item("EXEN").Total += .Item("EX18").Total      '--acumula haber excentos
                        '============================================================================================================='

                    End With

                End With
            End With

        Catch ex As Exception
            ' An error stops the remaining weeks; totals already accumulated stay in the
            ' collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
        ' Also the result when mCONCEPTOSHrs is Nothing, in which case no concept is touched.
        Return Nothing
    End Function

    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 * 3 per hour, all taxable. Example: 400 and 3 hours
    ''' give 450 in indexes 0 and 2; zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Four elements, 0 to 3; indexes 1 and 3 stay 0, so the caller finds no exempt amount.
        Dim _RES(3) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    _RES(0) = (.SueldoDiario / 8 * 3 * Horas)
                    'EXCENTES + GRAVADAS + SUMA DE EXCENTOS PARA PODER CALCULAR CONTRA EL EXCENTO DE 9 SMDF
                    _RES(2) = _RES(0)
                    _RES(2) = _RES(0)
                End If
            End With

            Return _RES

        Catch ex As Exception
            ' After the message the function returns Nothing, and the caller's indexing of the
            ' result fails into its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 * 2 per hour. The exempt part is capped at the unit
    ''' (UMA_Diario or SalarioMinimoDf by ExentoUMA) times 10 for a "Q" category or 5 otherwise,
    ''' with indexes 0 total, 1 exempt, 2 taxable, 3 running exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()

        ' All zeros are returned when Horas is 0 or less.
        Dim _RES(4) As Double
        Try

            With mPERIODO

                With mTRABAJADOR
                    If Horas > 0 Then
                        Dim SalarioMensual As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Dias As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim SalarioQuincenal As Double = (SalarioMensual * Dias)

                        _RES(0) = (.SueldoDiario / 8 * 2 * Horas)
                        ' A worker at or below SalarioMinimoDf has the whole amount exempt, with
                        ' index 2 left at 0 until the accumulator check below.
                        If (.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                            _RES(1) = _RES(0)
                            _RES(3) = _RES(0)
                        Else
                            ' Otherwise half is exempt, up to the cap. Example: SueldoDiario 480
                            ' and 9 hours give 1080; a unit of 100 and a non-"Q" category cap at
                            ' 500, so the half of 540 becomes 500 exempt and 580 taxable.
                            If (_RES(0)) / 2 <= SalarioQuincenal Then
                                _RES(1) = (_RES(0)) / 2
                                _RES(2) = (_RES(0)) / 2
                                _RES(3) = (_RES(0)) / 2
                            Else
                                _RES(1) = SalarioQuincenal
                                _RES(2) = _RES(0) - SalarioQuincenal
                                _RES(3) = SalarioQuincenal
                            End If

                        End If

                        ' Keeps AcumEx plus this call's exempt share within the cap. Example: cap
                        ' 500, AcumEx 200 and share 500 give 300 exempt, 780 taxable and 500 in
                        ' index 3.
                        If ((AcumEx) + _RES(3)) > SalarioQuincenal Then
                            _RES(1) = SalarioQuincenal - AcumEx   'acuEx tiene lo ya considerado, _res(3) lo de arriba H.E. DOBLES ordinarias
                            If _RES(1) < 0 Then _RES(1) = 0
                            _RES(2) = _RES(0) - _RES(1)
                            _RES(3) = (SalarioQuincenal)
                        Else
                            ' Under the cap, index 3 returns the new running total including
                            ' AcumEx.
                            _RES(3) = AcumEx + _RES(3)
                        End If


                    End If
                End With
            End With

            Return _RES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            ' Leaves with Nothing as the result.
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed hours at SueldoDiario / 7 * 2 per hour, capped at the unit times 5 whatever the
    ''' category. There is no AcumEx adjustment, so index 3 holds only this call's exempt share.
    ''' Example: 700 and 4 hours give 800; a unit of 100 caps at 500; the half of 400 fits, so 400
    ''' is exempt and 400 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()

        Dim _RES(4) As Double
        Try

            With mPERIODO

                With mTRABAJADOR
                    If Horas > 0 Then
                        Dim SalarioMensual As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SalarioQuincenal As Double = SalarioMensual * 5

                        _RES(0) = (.SueldoDiario / 7 * 2 * Horas)
                        ' The minimum-wage test compares with SalarioMinimoDf even when the cap
                        ' uses UMA_Diario.
                        If (.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                            _RES(1) = _RES(0)
                            _RES(3) = _RES(0)
                        Else
                            If (_RES(0)) / 2 <= SalarioQuincenal Then
                                _RES(1) = (_RES(0)) / 2
                                _RES(2) = (_RES(0)) / 2
                                _RES(3) = (_RES(0)) / 2
                            Else
                                _RES(1) = SalarioQuincenal
                                _RES(2) = _RES(0) - SalarioQuincenal
                                _RES(3) = SalarioQuincenal
                            End If

                        End If

                    End If
                End With
            End With

            Return _RES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Function

        End Try
    End Function

    ''' <summary>
    ''' Prices descanso days at twice SueldoDiario per day, with a cap of the unit times 5 times
    ''' nExentos, which the caller fills with the raw record count. Example: a unit of 100 and 2
    ''' records give a cap of 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double,
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim _RES(4) As Double
        Try

            With mPERIODO

                With mTRABAJADOR

                    If Dias > 0 Then

                        Dim SalarioMensual As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SalarioQuincenal As Double = SalarioMensual * 5 * nExentos

                        ' Example: SueldoDiario 400 and one day give 800, of which half, 400, is
                        ' exempt above minimum wage.
                        _RES(0) = .SueldoDiario * 2 * Dias
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            _RES(1) = _RES(0)
                            _RES(3) = _RES(0)
                        Else
                            If (_RES(0)) / 2 <= SalarioQuincenal Then
                                _RES(1) = (_RES(0)) / 2
                                _RES(2) = (_RES(0)) / 2
                                _RES(3) = (_RES(0)) / 2
                            Else
                                _RES(1) = SalarioQuincenal
                                _RES(2) = _RES(0) - SalarioQuincenal
                                _RES(3) = SalarioQuincenal
                            End If

                        End If

                        ' Same accumulator limit as the doubles. Example: cap 1000, AcumEx 700 and
                        ' share 400 give 300 exempt, 500 taxable and 1000 in index 3.
                        If ((AcumEx) + _RES(3)) > SalarioQuincenal Then
                            _RES(1) = SalarioQuincenal - AcumEx   'acuEx tiene lo ya considerado, _res(3) lo de arriba H.E. DOBLES ordinarias
                            If _RES(1) < 0 Then _RES(1) = 0
                            _RES(2) = _RES(0) - _RES(1)
                            _RES(3) = (SalarioQuincenal)
                        Else
                            _RES(3) = AcumEx + _RES(3)
                        End If

                    End If

                End With

            End With

            Return _RES

        Catch ex As Exception
            ' After the message the function returns Nothing.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

#End Region
End Class
