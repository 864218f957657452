' Computes payroll concept amounts for one worker. Each p_ routine reads captured values from the
' concept collection, keyed by code, and sets each concept's Total, Exento and Gravado, adding
' taxable amounts into the PGR1 or PGR2 accumulators. p_10_HORAS_EXTRAS_ first merges overtime
' rows by week. For each week it then prices double hours, triple hours, holidays, rest days and
' fixed hours through the private SUB_ helpers, which return arrays of total, exempt, taxable and
' running exempt amount. One weekly exemption allowance is drawn down by those concepts in that
' order, and every routine reports its own exceptions in a message box instead of rethrowing.
Option Strict Off
Imports System.Windows.Forms


Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO
    ''' <summary>
    ''' Pays pending days. When DPEND is captured with a nonzero Cap1, that day count becomes
    ''' DPEND's total and concept 05's quantity, and 05 is paid at the daily wage, e.g. 3 days at
    ''' 400 gives 1200. Concept 05 is then added to PGR1 and treated as fully taxable even when
    ''' DPEND is not captured, so a 05 total already present is still counted.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'DIAS PENDIENTES
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 = 0 Then
                    Else
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' PGR1 is accumulated, not assigned, so each call in one calculation adds concept
                ' 05 again.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reimbursement concept 06: a captured Cap1 becomes the total, and the whole amount is exempt
    ''' with nothing taxable; unlike the neighbouring routines it adds nothing to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'REMBOLSO I N F O N A V I T
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 07 takes its captured Cap1 as total, adds it to PGR1 and marks it fully
    ''' taxable; when not captured, whatever total 07 already holds is used.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as concept 07 for concept 08: a captured Cap1 becomes the total, which goes to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08A uses a captured Cap1 directly. Otherwise the amount is 16 daily units (UMA when
    ''' AplicaUma is SI, else the minimum wage) minus concept 31's total. With a unit of 100 and 31
    ''' at 1200, the result is 1600 minus 1200, which is 400. The result goes to PGR2, not PGR1, and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim UMASM As Double

                .Item("08A").Total = 0
                ' Called on every run, whether or not 08A is captured.
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    UMASM = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim TotalUma As Double
                    TotalUma = UMASM * 16
                    ' Concept 31 must already be calculated; when its total is zero, 08A stays at
                    ' the zero set above.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = TotalUma - .Item("31").Total
                    End If
                End If

                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the overtime rows in mCONCEPTOSHrs. Returns at once when no collection is given,
    ''' before any total is reset.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim FactorIntegracion_x_Dia As Double
                        Dim Pago_Diario_con_Factor As Double
                        Dim Exento10P1_His As Double
                        Dim Exento17 As Double
                        Dim Exento18 As Double
                        Dim Exento10C As Double
                        Dim Exento10 As Double
                        Dim TotalExcentos As Double
                        Dim TiempoExtraFilter As CLS_TIEMPoEXTRA
                        Dim TiempoExtraObj As CLS_TIEMPoEXTRA
                        Dim TiempoExtraCollection As New CLS_TIEMPoEXTRA_COLLECTION

                        'INICIALIZAR TOTALES

                        .Item("10").Total = 0
                        ' Only the totals of 10, EX10 and 11 are reset. The Cap1 and Exento of
                        ' these concepts, and the totals of 17, 18 and 10C, are added to below
                        ' without a reset here.
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        TotalExcentos = 0

                        'AGRUPACION DE CONCEPTOS POR SEMANAS
                        Dim AuxSemana As Integer = 0
                        ' Ia counts every input row, not weeks, and is later passed to the helpers
                        ' as NumExentos.
                        Dim Ia As Integer = 0
                        For Each TiempoExtraObj In mCONCEPTOSHrs
                            Ia += 1
                            ' A new weekly accumulator, keyed by the week number as text, is
                            ' started whenever the week differs from the previous row's; rows of
                            ' one week are only merged when they arrive next to each other.
                            If CInt(TiempoExtraObj.Semana) <> AuxSemana Then
                                TiempoExtraFilter = New CLS_TIEMPoEXTRA
                                TiempoExtraFilter.ClaveConcepto = TiempoExtraObj.Semana.ToString
                            Else
                                TiempoExtraFilter = TiempoExtraCollection(TiempoExtraObj.Semana.ToString)
                            End If
                            ' Hour and day counts of rows in the same week are summed into the
                            ' accumulator, while the period key and week are taken from the last
                            ' row.
                            TiempoExtraFilter.DescansoActuales += TiempoExtraObj.DescansoActuales
                            TiempoExtraFilter.DescansoAnteriores += TiempoExtraObj.DescansoAnteriores
                            TiempoExtraFilter.DescansoTotal += TiempoExtraObj.DescansoTotal
                            TiempoExtraFilter.FestivoActual += TiempoExtraObj.FestivoActual
                            TiempoExtraFilter.FestivoAnteriores += TiempoExtraObj.FestivoAnteriores
                            TiempoExtraFilter.FestivoTotal += TiempoExtraObj.FestivoTotal
                            TiempoExtraFilter.HorasExtraActuales += TiempoExtraObj.HorasExtraActuales
                            TiempoExtraFilter.HorasExtraAnteriores += TiempoExtraObj.HorasExtraAnteriores
                            TiempoExtraFilter.HorasExtraTotales += TiempoExtraObj.HorasExtraTotales
                            TiempoExtraFilter.HorasExtra_fijas += TiempoExtraObj.HorasExtra_fijas
                            TiempoExtraFilter.ClavePeriodo = TiempoExtraObj.ClavePeriodo
                            TiempoExtraFilter.Semana = TiempoExtraObj.Semana

                            TiempoExtraCollection.Add(TiempoExtraFilter)

                            AuxSemana = TiempoExtraObj.Semana
                        Next
                        ' Reset so that the first grouped week starts with TotalExcentos at zero.
                        AuxSemana = 0

                        ' The exemption unit for the weekly allowance follows concept 10's
                        ' Exento_UMA flag: the daily UMA when set, else the daily minimum wage.
                        Dim UMASM As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        'PROCESO DEL CALCULO DE TIEMPOS EXTRAS
                        For Each TiempoExtraObj In TiempoExtraCollection
                            ' For categories starting with Q the allowance is 10 units instead of
                            ' 5, e.g. a unit of 100 gives 1000 rather than 500. MontoExcento is
                            ' declared inside the loop, so each grouped week starts with the full
                            ' allowance, which concepts 10, 17, 18 and 10C then draw down in that
                            ' order.
                            Dim Multiplicador As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim MontoExcento As Double = UMASM * Multiplicador

                            ' TotalExcentos, the running exempt amount passed to the helpers,
                            ' restarts when the week changes; AuxSemana is only updated inside the
                            ' branch below.
                            If TiempoExtraObj.Semana <> AuxSemana Then TotalExcentos = 0
                            Dim NumExentos As Double = Ia

                            ' Hours up to 9 per week (18 for Q categories) are paid double and the
                            ' rest triple. So 12 hours in a weekly period add 9 double and 3
                            ' triple, while 5 hours add 5 double and none triple.
                            Dim TESemana As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim Dominicales As Integer = TESemana
                            'NUEVA LOGICA
                            TiempoExtraObj.HorasExtraDobles += IIf(TiempoExtraObj.HorasExtraActuales >= Dominicales, Dominicales, TiempoExtraObj.HorasExtraActuales)
                            TiempoExtraObj.HorasExtraTriples += IIf(TiempoExtraObj.HorasExtraActuales >= Dominicales, TiempoExtraObj.HorasExtraActuales - Dominicales, 0)

                            If Not TiempoExtraFilter.IsSemanaTrunca Then

                                Dim ExentoConcepto As Double

                                'Multiplicar Hr, por 2
                                Dim HED As Double()
                                ' HED holds total pay, exempt part, taxable part and running
                                ' exempt amount, in that order.
                                HED = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TiempoExtraObj.HorasExtraDobles, 0, CInt(NumExentos), TotalExcentos, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += TiempoExtraObj.HorasExtraDobles
                                .Item("10").Total += HED(0)

                                ' Keeps the larger running exempt amount so that later helpers see
                                ' what this week has already exempted.
                                TotalExcentos = Math.Max(TotalExcentos, HED(3))

                                ExentoConcepto = HED(1)
                                ' When the helper's exempt part reaches the remaining allowance,
                                ' only the allowance is exempt, the rest of the pay goes to PGR1,
                                ' and the allowance is used up. Otherwise the helper's own exempt
                                ' and taxable parts are taken, and the allowance shrinks by the
                                ' exempt part, never below zero. E.g. an allowance of 500 and an
                                ' exempt part of 450 leave 50 for the later concepts.
                                If ExentoConcepto >= MontoExcento Then
                                    .Item("EX10").Total += MontoExcento
                                    .Item("10").Exento += MontoExcento
                                    .Item("PGR1").Total += HED(0) - MontoExcento
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExcento = 0
                                Else
                                    .Item("EX10").Total += HED(1)
                                    .Item("PGR1").Total += HED(2)
                                    .Item("10").Exento += HED(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExcento -= HED(1)
                                    MontoExcento = IIf(MontoExcento <= 0, 0, MontoExcento)
                                End If

                                'Multiplicar Hr1, por 3
                                Dim HET As Double()
                                ' Triple hours get no exemption: their full pay is taxable and
                                ' goes to PGR1.
                                HET = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TiempoExtraObj.HorasExtraTriples)

                                .Item("11").Cap1 += TiempoExtraObj.HorasExtraTriples
                                .Item("11").Total += HET(0)
                                .Item("PGR1").Total += HET(2)
                                'EXENTO
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                'FESTIVO 1
                                Dim F1 As Double()
                                ' Holidays (concept 17) draw on the same allowance, and F1 is read
                                ' with the same four slots as HED. The exemption unit passed here
                                ' follows 17's AplicaUma text rather than concept 10's flag.
                                F1 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TiempoExtraObj.FestivoActual, 0, NumExentos, TotalExcentos, .Item("17").AplicaUma)

                                .Item("17").Cap1 += TiempoExtraObj.FestivoActual
                                .Item("17").Total += F1(0)
                                TotalExcentos = Math.Max(TotalExcentos, F1(3))

                                ExentoConcepto = F1(1)
                                ' Taking the whole remaining allowance works as for concept 10,
                                ' but 17's taxable part is not added to PGR1 here. When the
                                ' allowance is already zero and 17 has pay, a token 0.01 is marked
                                ' exempt.
                                If ExentoConcepto >= MontoExcento Then
                                    If MontoExcento > 0 Then
                                        .Item("EX17").Total += MontoExcento
                                        .Item("17").Exento += MontoExcento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExcento = 0
                                    Else
                                        If .Item("17").Total <> 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoExcento = 0
                                        End If

                                    End If

                                Else
                                    If ExentoConcepto = 0 Then
                                        If .Item("17").Total <> 0 And ExentoConcepto > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoExcento = 0
                                        End If
                                    Else
                                        ' A partial exempt part is taken in full and reduces the
                                        ' allowance, floored at zero.
                                        .Item("EX17").Total += ExentoConcepto
                                        .Item("17").Exento += ExentoConcepto
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExcento -= ExentoConcepto
                                        MontoExcento = IIf(MontoExcento <= 0, 0, MontoExcento)
                                    End If
                                End If


                                Dim D1 As Double()
                                ' Rest days (concept 18) are priced from the week's current rest
                                ' days, using 18's AplicaUma for the unit.
                                D1 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TiempoExtraObj.DescansoActuales, 0, NumExentos, TotalExcentos, .Item("18").AplicaUma)

                                .Item("18").Cap1 += TiempoExtraObj.DescansoActuales
                                .Item("18").Total += D1(0)
                                TotalExcentos = Math.Max(TotalExcentos, D1(3))

                                ExentoConcepto = D1(1)
                                ' Same allowance rule as concept 10, but only the partial branch
                                ' adds the helper's taxable part to PGR1.
                                If ExentoConcepto >= MontoExcento Then
                                    .Item("EX18").Total += MontoExcento
                                    .Item("18").Exento += MontoExcento
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExcento = 0
                                Else
                                    .Item("EX18").Total += D1(1)
                                    .Item("PGR1").Total += D1(2)
                                    .Item("18").Exento += D1(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExcento -= D1(1)
                                    MontoExcento = IIf(MontoExcento <= 0, 0, MontoExcento)
                                End If


                                Dim HEF As Double()
                                ' Fixed overtime hours (concept 10C) share the EX10 exempt bucket
                                ' with concept 10 and follow 10C's own Exento_UMA flag.
                                HEF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TiempoExtraObj.HorasExtra_fijas, 0, CInt(NumExentos), TotalExcentos, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += TiempoExtraObj.HorasExtra_fijas
                                .Item("10C").Total += HEF(0)
                                ' Unlike the other concepts, the helper's exempt part is added to
                                ' TotalExcentos rather than compared with Math.Max.
                                TotalExcentos += HEF(1)

                                ExentoConcepto = HEF(1)
                                ' The allowance is applied only while some remains; when none
                                ' remains and 10C has pay, nothing more is exempted and 10C's
                                ' taxable part is its total minus what is already exempt.
                                If ExentoConcepto >= MontoExcento And MontoExcento > 0 Then
                                    .Item("EX10").Total += MontoExcento
                                    .Item("10C").Exento += MontoExcento
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExcento = 0
                                ElseIf ExentoConcepto > 0 And MontoExcento > 0 And ExentoConcepto < MontoExcento Then
                                    .Item("EX10").Total += HEF(1)
                                    .Item("10C").Exento += HEF(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExcento -= D1(1)
                                    MontoExcento = IIf(MontoExcento <= 0, 0, MontoExcento)
                                ElseIf .Item("10C").Total <> 0 And ExentoConcepto >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExcento = 0
                                End If

                                ' AuxSemana is recorded only for weeks that were processed, so the
                                ' next comparison uses the last processed week.
                                AuxSemana = TiempoExtraObj.Semana
                            End If
                        Next

                        ' Once all weeks are done, the three exempt buckets are added into the
                        ' overall EXEN total.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple-hour pay is the hourly wage (daily wage over 8) times 3 times the hours, e.g. 400
    ''' over 8, times 3, times 3 hours gives 450. The whole amount is placed in slot 2 as taxable,
    ''' slot 1 stays zero, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim Montos(3) As Double
                If Horas > 0 Then
                    Montos(0) = (.SueldoDiario / 8 * 3) * Horas
                    Montos(2) = Montos(0)
                    Montos(2) = Montos(0)
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Double-hour pay is the daily wage over 8, times 2, times the hours. The slots returned are
    ''' total, exempt, taxable and running exempt amount, and zero or negative hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double,
                                MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim Montos(4) As Double
                    Dim UMASM As Double
                    If Horas > 0 Then
                        Dim Topes As Double
                        'OBTENER EL UMA VIGENTE
                        UMASM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is 5 daily units, or 10 when the period category starts with Q.
                        Dim Multiplicador As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Topes = UMASM * Multiplicador
                        Montos(0) = ((.SueldoDiario / 8) * 2) * Horas

                        ' A worker paid at or below the daily minimum wage has the whole amount
                        ' exempt.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Montos(1) = Montos(0)
                            Montos(3) = Montos(0)
                        Else
                            ' Otherwise half the pay is exempt up to the cap. With a daily wage of
                            ' 400 and 9 hours the pay is 900 and half is 450, so a cap of 500
                            ' leaves 450 exempt and 450 taxable, while a cap of 300 would give 300
                            ' exempt and 600 taxable.
                            If (Montos(0) / 2) <= Topes Then
                                Montos(1) = Montos(0) / 2
                                Montos(2) = Montos(0) / 2
                                Montos(3) = Montos(0) / 2
                            Else
                                Montos(1) = Topes
                                Montos(2) = Montos(0) - Topes
                                Montos(3) = Topes
                            End If
                        End If

                        ' Checked against what was already exempted this week. With AcumEx at 100
                        ' and 450 more, 550 exceeds a cap of 500, so the exempt part drops to 400
                        ' and the running amount is set to the cap; the taxable slot keeps its
                        ' earlier value.
                        If AcumEx + Montos(3) > Topes Then
                            Montos(1) = Topes - AcumEx
                            If Montos(1) < 0 Then
                                Montos(1) = 0
                            End If
                            Montos(3) = Topes
                        Else
                            ' Below the cap, the running amount simply grows by this concept's
                            ' exempt part.
                            Montos(3) = AcumEx + Montos(3)
                        End If
                    End If
                    Return Montos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime uses the daily wage over 7, times 2, times the hours, with a cap of 5 daily
    ''' units whatever the period category. E.g. a wage of 350 and 2 hours give 200, half of which
    ''' is exempt. It does not check AcumEx, so slot 3 holds only this concept's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double,
                                MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim Montos(4) As Double
                    Dim UMASM As Double
                    If Horas > 0 Then
                        Dim Topes As Double
                        'OBTENER EL UMA VIGENTE
                        UMASM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Topes = UMASM * 5

                        Montos(0) = ((.SueldoDiario / 7) * 2) * Horas

                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Montos(1) = Montos(0)
                            Montos(3) = Montos(0)
                        Else
                            If (Montos(0) / 2) <= Topes Then
                                Montos(1) = Montos(0) / 2
                                Montos(2) = Montos(0) / 2
                                Montos(3) = Montos(0) / 2
                            Else
                                Montos(1) = Topes
                                Montos(2) = Montos(0) - Topes
                                Montos(3) = Topes
                            End If
                        End If
                    End If
                    Return Montos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day, e.g. 400 for 2 days gives 1600. The cap scales
    ''' with nExentos as 5 units times that count, so a unit of 100 and 3 rows give a cap of 1500.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double,
                       ByVal nExentos As Double, ByVal AcumEx As Double, ByVal AplicaUMA As String) As Double()
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim Montos(4) As Double
                    Dim UMASM As Double
                    If Dias > 0 Then
                        Dim Topes As Double
                        'OBTENER EL UMA VIGENTE
                        UMASM = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Topes = UMASM * 5 * nExentos

                        Montos(0) = (.SueldoDiario * 2) * Dias

                        ' Here full exemption applies when the daily wage is at or below the
                        ' chosen unit, not at or below the minimum wage.
                        If .SueldoDiario <= UMASM Then
                            Montos(1) = Montos(0)
                            Montos(3) = Montos(0)
                        Else
                            If (Montos(0) / 2) <= Topes Then
                                Montos(1) = Montos(0) / 2
                                Montos(2) = Montos(0) / 2
                                Montos(3) = Montos(0) / 2
                            Else
                                Montos(1) = Topes
                                Montos(2) = Montos(0) - Topes
                                Montos(3) = Topes
                            End If
                        End If

                        ' Same running-cap adjustment as the double-hour helper, measured against
                        ' this scaled cap.
                        If AcumEx + Montos(3) > Topes Then
                            Montos(1) = Topes - AcumEx
                            If Montos(1) < 0 Then
                                Montos(1) = 0
                            End If
                            Montos(3) = Topes
                        Else
                            Montos(3) = AcumEx + Montos(3)
                        End If
                    End If

                    Return Montos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

End Class
