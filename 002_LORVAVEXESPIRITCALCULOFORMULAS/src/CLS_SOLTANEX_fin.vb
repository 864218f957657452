' Computes the earning, deduction and day-count concepts of a calculation run tied to an
' employee's leaving date (FechaBaja). Each method reads and writes entries of one
' CLS_COLLECTION_CONCEPTOS keyed by concept code, so results pass between methods only through
' that collection and a few global tables. ProcesarCalculoFiniquito fixes the order: day counters,
' then earnings, then c_PERC_PERCEPCIONES_, c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_,
' then deductions and closing steps, and later steps read what earlier ones stored, such as DPEND,
' DVAC, 20A.Cap1, EX10, EX44 and 45. Many earnings split Total into Exento and Gravado against a
' cap built from gPARAMS02.UMA_Diario or SalarioMinimoDf, and some add the taxed part to PGR1.
' Most methods use Cap1, Cap2 or Cap3 instead of computing when a concept is Capturado, and every
' method catches its own exceptions and shows the message, so a failing step leaves its concepts
' partly set while the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.PREINICIAL

Partial Public Class CLS_SOLTANEX_fin
    Inherits CLS_SOLTANEX

    Dim OPERACION As String
    ''' <summary>
    ''' Pays pending days as concept 05, but only from captured input: when DPEND is Capturado with
    ''' a nonzero Cap1, DPEND.Total takes those days, 05.Cap1 repeats them and 05.Total prices them
    ''' at SueldoDiario. Whether or not that happens, the current 05.Total is added to PGR1 and
    ''' becomes all Gravado. An uncaptured 05 therefore passes on whatever Total it already held.
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA are not read here.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' DPEND is cleared on every call, so when it is not captured, or Cap1 is 0, it
                    ' stays 0 for the later steps that sum it into day counts: p_40, p_41, p_45,
                    ' d_52, d_56, d_59 and d_51_ISPT_FIN_.
                    .Item("DPEND").Total = 0
                    If .Item("DPEND").Capturado = True Then
                        If Not .Item("DPEND").Cap1 = 0 Then
                            .Item("DPEND").Total = .Item("DPEND").Cap1
                            ' Only a period category whose first letter is S scales the captured
                            ' days by 1.1666 before pricing; other categories use Cap1 as entered.
                            ' Example: Cap1 6, category S, SueldoDiario 300 give DPEND 6.9996 days
                            ' and 05.Total 2099.88; the same input in category Q gives 6 days and
                            ' 1800.
                            If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                                .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                    ' PGR1 collects the taxed share of earnings across methods. All of 05.Total
                    ' goes in here, which matches the Exento of 0 set just below.
                    With .Item("PGR1")
                        .Total = .Total + mCONCEPTOS.Item("05").Total
                    End With
                    .Item("05").Exento = 0
                    .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 are each split into an
    ''' exempt part and a taxed part. The exempt parts share one limit, SalMin3, and are tracked in
    ''' EX10, EX17 and EX18. Concept 17 only gets what 10 left of that limit, and 18 what 10 and 17
    ''' left. That is why the blocks must stay in this order. Each taxed share is added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'TIEMPO EXTRA DOBLE O TRIPLE
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'PROCESA AQUI HORAS EXTRAS DOBLES Y TRIPLES
                        '-----------------------------------------------
                        .Item("10").Total = 0
                        ' Only 10, 11 and EX10 are cleared here. When 17 or 18 is not captured,
                        ' 17, 18, EX17 and EX18 keep their earlier values. The 18 block subtracts
                        ' whatever EX17 then holds.
                        .Item("11").Total = 0
                        .Item("EX10").Total = 0
                        'configuracion general para calculo tiempo extra
                        Dim TIPOPAGO As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                        Dim UMA As Double
                        ' Exenciones grabados T.Dob
                        Dim SalMin3 As Double

                        '**** Horas Extras
                        If .Item("10").Capturado = True Then

                            ' For 10, Cap1 alone is a count priced at the hourly rate SueldoDiario
                            ' / 8, doubled. Cap2 alone is an amount taken as entered. Both set, or
                            ' both zero, leave Total at the 0 from the reset. Example:
                            ' SueldoDiario 400 and Cap1 3 give 50 * 2 * 3 = 300.
                            If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                                .Item("10").Total = (CDbl(mTRABAJADOR.SueldoDiario / 8) * 2) * (CDbl(.Item("10").Cap1))
                            End If
                            If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                                .Item("10").Total = CDbl(.Item("10").Cap2)
                            End If
                            ' Exento_UMA picks UMA_Diario instead of SalarioMinimoDf as the base,
                            ' and the limit is five of those days times TIPOPAGO. Example: base
                            ' 100 and TIPOPAGO 1 give SalMin3 500; TIPOPAGO 2 gives 1000.
                            UMA = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            SalMin3 = (UMA * 5) * TIPOPAGO
                            ' A SueldoDiario at or below SalarioMinimoDf makes all of 10 exempt
                            ' regardless of SalMin3. In that case nothing is added to PGR1.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX10").Total = .Item("10").Total
                                .Item("10").Exento = .Item("10").Total
                                .Item("10").Gravado = (.Item("10").Total) - (.Item("10").Exento)
                            Else
                                ' Above that wage, half of 10 is exempt as long as the half fits
                                ' in SalMin3. Otherwise exactly SalMin3 is exempt, and the rest
                                ' goes to PGR1 as Gravado. Example with SalMin3 500: Total 800
                                ' gives Exento 400 and adds 400 to PGR1. Total 1200 has a half of
                                ' 600 over the limit, so Exento is 500 and PGR1 grows by 700.
                                If (.Item("10").Total / 2) <= SalMin3 Then
                                    .Item("EX10").Total = (.Item("10").Total) / 2
                                    .Item("PGR1").Total += (.Item("10").Total) / 2
                                    .Item("10").Exento = (.Item("10").Total) / 2
                                    .Item("10").Gravado = (.Item("10").Total) - (.Item("10").Exento)
                                Else    ' Gravados ya menos los exentos
                                    .Item("EX10").Total = SalMin3
                                    .Item("PGR1").Total += (.Item("10").Total) - (SalMin3)
                                    .Item("10").Exento = SalMin3
                                    .Item("10").Gravado = (.Item("10").Total) - (.Item("10").Exento)
                                End If
                            End If
                        End If
                        ' Fin Hrs Ext Dobles

                        '**** Aqui comienzan las horas extras triples
                        If .Item("11").Capturado = True Then
                            ' Triple hours price Cap1 at three times the hourly rate and are fully
                            ' taxed, so all of 11 goes to PGR1. Cap2 is not considered for 11.
                            ' Example: SueldoDiario 400 and Cap1 2 give 50 * 3 * 2 = 300.
                            .Item("11").Total = (CDbl(mTRABAJADOR.SueldoDiario / 8) * 3) * (CDbl(.Item("11").Cap1))
                            .Item("PGR1").Total += .Item("11").Total
                            .Item("11").Exento = 0
                            .Item("11").Gravado = (.Item("11").Total) - (.Item("11").Exento)
                        End If
                        'fin de horas extras triples

                        '**** Aqui comienzan las HE dobles del periodo***********A
                        If .Item("17").Capturado = True Then
                            If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                                ' Unlike 10, concepts 17 and 18 price Cap1 at SueldoDiario times 2
                                ' per unit, not at the hourly rate. Example: SueldoDiario 400 and
                                ' Cap1 1 give 800.
                                .Item("17").Total = CDbl(mTRABAJADOR.SueldoDiario) * 2 * (CDbl(.Item("17").Cap1))
                            End If
                            If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                                .Item("17").Total = CDbl(.Item("17").Cap2)
                            End If
                            UMA = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            SalMin3 = (UMA * 5) * TIPOPAGO
                            ' As with 10, a SueldoDiario at or below SalarioMinimoDf makes 17
                            ' fully exempt without comparing against the shared limit or EX10.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX17").Total = .Item("17").Total
                                .Item("17").Exento = .Item("17").Total
                                .Item("17").Gravado = (.Item("17").Total) - (.Item("17").Exento)
                            Else
                                ' 17 draws on what remains of SalMin3 after EX10. Example: SalMin3
                                ' 500, EX10 300, 17.Total 600. Half of 17 plus EX10 is 600, which
                                ' is above 500, so EX17 is 200 and PGR1 grows by 600 - 200 = 400.
                                ' With 17.Total 300, the test gives 450, so EX17 is 150.
                                If ((.Item("17").Total) / 2) + .Item("EX10").Total <= SalMin3 Then
                                    .Item("EX17").Total = (.Item("17").Total) / 2
                                    .Item("PGR1").Total += (.Item("17").Total) / 2
                                    .Item("17").Exento = (.Item("17").Total) / 2
                                    .Item("17").Gravado = (.Item("17").Total) - (.Item("17").Exento)
                                Else    ' Gravados ya menos los exentos 
                                    .Item("EX17").Total = (SalMin3 - .Item("EX10").Total)
                                    .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                                    .Item("17").Exento = (SalMin3 - .Item("EX10").Total)
                                    .Item("17").Gravado = (.Item("17").Total) - (.Item("17").Exento)
                                End If

                            End If
                        End If

                        '18
                        '**** Aqui comienzan las HE dobles del periodo***********A
                        If .Item("18").Capturado = True Then
                            If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                                .Item("18").Total = CDbl(mTRABAJADOR.SueldoDiario) * 2 * (CDbl(.Item("18").Cap1))
                            End If
                            If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                                .Item("18").Total = CDbl(.Item("18").Cap2)
                            End If
                            UMA = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            SalMin3 = (UMA * 5) * TIPOPAGO
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                .Item("EX18").Total = .Item("18").Total
                                .Item("18").Exento = .Item("18").Total
                                .Item("18").Gravado = (.Item("18").Total) - (.Item("18").Exento)
                            Else
                                ' 18 fits its half into what EX10 and EX17 left of SalMin3.
                                ' Otherwise it receives that remainder as Exento, and the rest of
                                ' 18 is added to PGR1.
                                If ((.Item("18").Total) / 2) + .Item("EX10").Total + .Item("EX17").Total <= SalMin3 Then
                                    .Item("EX18").Total = (.Item("18").Total) / 2
                                    .Item("PGR1").Total += (.Item("18").Total) / 2
                                    .Item("18").Exento = (.Item("18").Total) / 2
                                    .Item("18").Gravado = (.Item("18").Total) - (.Item("18").Exento)
                                Else    ' Gravados ya menos los exentos 
                                    .Item("EX18").Total = SalMin3 - .Item("EX10").Total - .Item("EX17").Total
                                    .Item("PGR1").Total += (.Item("18").Total) - (.Item("EX18").Total)
                                    .Item("18").Exento = (SalMin3 - .Item("EX10").Total - .Item("EX17").Total)
                                    .Item("18").Gravado = (.Item("18").Total) - (.Item("18").Exento)
                                End If
                                ' This floor at 0 applies to EX18 only, after 18.Exento and the
                                ' PGR1 addition have already been set from the unfloored
                                ' remainder.
                                If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes proportional vacation pay 20A and, with it, vacation premium 21, then splits 21
    ''' against its exempt cap. A captured 20A uses its Cap inputs. Otherwise, unless ClaveFiniquito
    ''' is EXTRA, the days since the last anniversary, less absences, earn PrestacionVacaciones /
    ''' 365 vacation days each, priced at SueldoDiario. The DVAC days and 20A.Cap1 stored here are
    ''' read later by d_51_ISPT_FIN_, c_DVIG_DiasTrabajados_FIN and
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' YearActual is set from a "01/01/year" string, which reads as 1 January
                        ' whether the current culture puts the day or the month first.
                        Dim YearActual As New Date
                        ' The window starts on 1 January of the year of FechaBaja. A later hire
                        ' date moves the start to FechaIngreso.
                        YearActual = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        If mFINIQUITO.FechaIngreso < YearActual Then
                            YearActual = YearActual
                        Else
                            YearActual = mFINIQUITO.FechaIngreso
                        End If
                        ' Absences are counted over the window from YearActual to FechaBaja.
                        ' DiasAusentismo counts rows of types F, P, X and S, and DiasAusentismoInc
                        ' counts rows of type I, one day per row. Both stay 0 when GetAusentismos
                        ' returns Nothing.
                        Dim DiasAusentismo As Integer
                        Dim DiasAusentismoInc As Integer
                        Dim rows As System.Data.DataRow()
                        Dim tblAusentismos As System.Data.DataTable
                        tblAusentismos = mTRABAJADOR.GetAusentismos
                        Dim strBusqueda As String
                        If Not tblAusentismos Is Nothing Then
                            ' DataTable.Select reads #...# date literals month first, hence the
                            ' MM/dd/yyyy format. Both bounds are inclusive, so an absence dated on
                            ' FechaBaja itself counts.
                            strBusqueda = "(fecha_ausentismo>=#" & Format(YearActual, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rows = tblAusentismos.Select(strBusqueda)
                            DiasAusentismo = rows.Length
                            strBusqueda = "(fecha_ausentismo>=#" & Format(YearActual, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                            rows = tblAusentismos.Select(strBusqueda)
                            DiasAusentismoInc = rows.Length
                        End If
                        ' For a captured 20A, Cap2 alone is an amount. Cap1 alone is a number of
                        ' days priced at SueldoDiario; those days are also added to DVAC and
                        ' copied to 21.Cap1. Both zero clears 20A, DVAC and 21.Cap1. With both
                        ' nonzero, none of the branches runs and 20A.Total keeps its prior value.
                        If .Item("20A").Capturado = True Then
                            If Not .Item("20A").Cap2 = 0 And .Item("20A").Cap1 = 0 Then
                                .Item("20A").Total = .Item("20A").Cap2
                            Else
                                If Not .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                                    .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                                    .Item("DVAC").Total += .Item("20A").Cap1
                                    .Item("21").Cap1 = .Item("20A").Cap1
                                Else
                                    If .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                                        .Item("20A").Total = 0
                                        .Item("DVAC").Total = 0
                                        .Item("21").Cap1 = 0
                                    End If
                                End If
                            End If
                            ' A captured 20A is added to PGR1 in full and is fully taxed. When its
                            ' Total is nonzero, 21 is set to f_pvaca percent of that amount.
                            ' Example: 20A.Total 2000 and f_pvaca 25 give 21.Total 500 and 21.Cap2
                            ' 25.
                            .Item("PGR1").Total += .Item("20A").Total
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                            If .Item("20A").Total <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                            End If
                        Else
                            ' The ClaveFiniquito check trims the key first. For EXTRA, the
                            ' uncaptured 20A and 21 are left as they were before this call, though
                            ' the 21 split further down still runs on any positive 21.Total.
                            If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                                'Proporcion Vacacional 
                                Dim DiasVac As Double = 0
                                Dim DiasVacPro As Double = 0.0
                                Dim SaldoVac As Double = 0
                                Dim TotalVacPro As Double = 0.0
                                Dim Fecha_Aniversario As Date
                                Dim DiasPagados As Integer
                                Dim ImporPrimaVac As Double
                                ' The counting period starts on the date fnUltimoAniversario
                                ' returns for FechaIngreso. If FechaBaja falls before that date,
                                ' the period starts one year earlier instead.
                                Fecha_Aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                                If mFINIQUITO.FechaBaja < Fecha_Aniversario Then
                                    Fecha_Aniversario = DateAdd(DateInterval.Year, -1, Fecha_Aniversario)
                                End If
                                ' DateDiff counts whole days between the dates, and the + 1
                                ' includes both ends. Example: anniversary 10 March and FechaBaja
                                ' 19 March give 9 + 1 = 10 days. A positive Dias_AntiguedadVig
                                ' then replaces this count outright.
                                DiasPagados = DateDiff(DateInterval.Day, Fecha_Aniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                                If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                    DiasPagados = mTRABAJADOR.Dias_AntiguedadVig
                                End If
                                If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                                    If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                        DiasPagados = DiasPagados - (DiasAusentismo + DiasAusentismoInc)
                                    End If
                                Else
                                    DiasPagados = DiasPagados - DiasAusentismo
                                End If
                                ' SaldoVac is 0, so DiasVac is just the accrual of
                                ' PrestacionVacaciones / 365 per counted day. Example:
                                ' PrestacionVacaciones 12 and 73 days give 2.4 days; at
                                ' SueldoDiario 500 that is a 20A of 1200.
                                DiasVacPro = mTRABAJADOR.PrestacionVacaciones / 365
                                DiasVac = SaldoVac

                                DiasVac += DiasVacPro * DiasPagados
                                TotalVacPro = DiasVac * mTRABAJADOR.SueldoDiario
                                ImporPrimaVac = (TotalVacPro + .Item("20A").Total) * ((mTRABAJADOR.PrestacionPrimaVacacional) / 100)

                                ' DVAC is added to, not replaced, so vacation days already stored
                                ' by the day-count steps are kept. 20A.Cap1 keeps the accrued days
                                ' for p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_, which prices the
                                ' premium from them.
                                .Item("DVAC").Total += DiasVac
                                .Item("20A").Cap1 = DiasVac
                                .Item("20A").Total = TotalVacPro
                                .Item("PGR1").Total += TotalVacPro
                                .Item("20A").Exento = 0
                                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                                ' A captured 21 keeps its own inputs. Cap1 is days at f_pvaca
                                ' percent of SueldoDiario; otherwise the accrued days at Cap2
                                ' percent; otherwise the Cap3 amount. An uncaptured 21 is priced
                                ' from the accrued days at f_pvaca percent. Example: 2.4 days,
                                ' SueldoDiario 500 and f_pvaca 25 give 21.Total 300.
                                If .Item("21").Capturado = True Then
                                    If .Item("21").Cap1 <> 0 Then
                                        .Item("21").Total = .Item("21").Cap1 * (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    Else
                                        If .Item("21").Cap2 <> 0 Then
                                            .Item("21").Total = DiasVac * (mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100))
                                        Else
                                            If .Item("21").Cap3 <> 0 Then
                                                .Item("21").Total = .Item("21").Cap3
                                            End If
                                        End If
                                    End If
                                Else
                                    .Item("21").Cap1 = DiasVac
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = DiasVac * (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                                End If
                            End If
                        End If
                        ' Any positive 21, whichever path set it, is split against a cap of 15
                        ' days of UMA_Diario or SalarioMinimoDf. When mANUALES is given and the
                        ' period does not start the year, the EX21 already accumulated this year
                        ' comes off the cap, floored at 0. p_21_PRIMA_VACACIONAL_FIN_ runs later
                        ' and can rewrite 21 and EX21, but the PGR1 amounts added here stay.
                        If .Item("21").Total > 0 Then
                            Dim ExentoPrima As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            If Not mANUALES Is Nothing Then
                                Dim EXCONC As CLS_CONCEPTO = mANUALES("EX21")
                                Dim parcial As Double
                                If mPERIODO.IsAnioInicio Then
                                    parcial = ExentoPrima
                                Else
                                    parcial = ExentoPrima - EXCONC.AcumuladoAnual
                                End If
                                If parcial < 0 Then parcial = 0
                                ' A remaining cap larger than 21 makes all of 21 exempt. Otherwise
                                ' the cap is exempt and the excess goes to PGR1. Example: a cap of
                                ' 1500 less 1000 accumulated leaves 500; a 21 of 800 then gives
                                ' Exento 500, Gravado 300 and adds 300 to PGR1.
                                If parcial > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = parcial
                                    .Item("PGR1").Total += .Item("21").Total - parcial
                                    .Item("21").Exento = parcial
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                If .Item("21").Total > ExentoPrima Then
                                    .Item("EX21").Total = ExentoPrima
                                    .Item("PGR1").Total += .Item("21").Total - ExentoPrima
                                    .Item("21").Exento = ExentoPrima
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation balance 20B as days times SueldoDiario, fully taxed and not added to PGR1.
    ''' The days come from Cap1 when captured. Otherwise, when PagaVac is SI, they come from the
    ''' SALDO of the employee's row in gdtVACACIONESSALDOS, with PRESTACION and DURACION kept in
    ''' Cap2 and Cap3. When there is no row, or PagaVac is not SI, the days are 0. Example: 7 days
    ''' at 400 give 2800.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mFINIQUITO
                        With mCONCEPTOS
                            Dim rows As System.Data.DataRow()
                            ' diasvac, prestacion and correspondiente are Integers, so a
                            ' fractional Cap1 or table value is rounded to a whole number when
                            ' stored.
                            Dim diasvac As Integer = 0
                            Dim prestacion As Integer = 0
                            Dim correspondiente As Integer = 0
                            If .Item("20B").Capturado = True Then
                                diasvac = .Item("20B").Cap1

                            Else
                                'Paga Saldo de Vacaciones
                                If mFINIQUITO.PagaVac = "SI" Then
                                    ' If the key matches several rows, only the first row returned
                                    ' is used.
                                    rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                    If rows.Length > 0 Then
                                        Dim dr As DataRow = rows(0)
                                        diasvac = dr("SALDO")
                                        prestacion = dr("PRESTACION")
                                        correspondiente = dr("DURACION")
                                        .Item("20B").Cap1 = diasvac
                                        .Item("20B").Cap2 = prestacion
                                        .Item("20B").Cap3 = correspondiente

                                    End If
                                End If
                            End If
                            ' These assignments run on every path. So a captured 20B ends with
                            ' Cap2 and Cap3 at 0, and an unpaid balance ends with Cap1, Total and
                            ' Gravado at 0.
                            .Item("20B").Cap1 = diasvac

                            .Item("20B").Cap2 = prestacion
                            .Item("20B").Cap3 = correspondiente
                            .Item("20B").Total = diasvac * mTRABAJADOR.SueldoDiario
                            .Item("20B").Exento = 0
                            .Item("20B").Gravado = .Item("20B").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets vacation premium 21 for the run. A captured 21 is priced from its Cap inputs and split
    ''' against a 15-day cap, without subtracting the EX21 accumulated this year. An uncaptured 21
    ''' is handed to p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ unless ClaveFiniquito is EXTRA, in
    ''' which case what p_20A_VacacionesProporcion left stays. Neither path adds to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("21").Capturado = True Then
                            ' All three Cap fields at 0 clear 21. Otherwise Cap3 wins over Cap1,
                            ' and Cap1 over Cap2. Cap2 is a percentage applied to the amounts of
                            ' 20 and 20A, not to days.
                            If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                                .Item("21").Total = 0
                                .Item("21").Cap2 = 0
                            Else
                                If Not .Item("21").Cap3 = 0 Then
                                    .Item("21").Total = .Item("21").Cap3
                                Else
                                    If Not .Item("21").Cap1 = 0 Then
                                        .Item("21").Total = .Item("21").Cap1 * (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    Else
                                        If Not .Item("21").Cap2 = 0 Then
                                            ' Example: 20 at 1000 and 20A at 1200 with Cap2 25
                                            ' give 21.Total 550.
                                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                                        End If
                                    End If
                                End If
                            End If

                            Dim ExentoPrima As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' The cap here is the full 15 days of UMA_Diario or SalarioMinimoDf.
                            ' Above it exactly the cap is exempt; at or below it all of 21 is.
                            ' Example: a cap of 1500 and Total 2000 give Exento 1500 and Gravado
                            ' 500.
                            If .Item("21").Total > ExentoPrima Then
                                .Item("EX21").Total = ExentoPrima
                                .Item("21").Exento = ExentoPrima
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            'Proporcion Vacacional 
                            If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                                If .Item("21").Capturado = True Then
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Else
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes an uncaptured premium 21 and its exempt split, overwriting Cap1, Cap2 and Cap3. The
    ''' exempt cap is 15 days of UMA_Diario or SalarioMinimoDf. When the yearly collection is given
    ''' and the period does not start the year, the EX21 accumulated this year comes off the cap,
    ''' floored at 0. Example: 2.4 days at SueldoDiario 500 and f_pvaca 25 give 300. With a cap of
    ''' 1500 and 1400 accumulated, Exento is 100 and Gravado 200.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '*** de momento no considera el caso de catorcenal, semanal o diario

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim ExentoProporcional As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim DiasProporcionalV20A As Double
                        DiasProporcionalV20A = .Item("20A").Cap1
                        ' A nonzero 20A.Cap1, as left by p_20A_VacacionesProporcion, selects the
                        ' per-day formula. Otherwise the premium is f_pvaca percent of the 20 and
                        ' 20A amounts, and their sum is kept in Cap3. Example: 20 at 0 and 20A at
                        ' 1200 with f_pvaca 25 give 300.
                        If DiasProporcionalV20A <> 0 Then
                            .Item("21").Total = DiasProporcionalV20A * (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                            .Item("21").Cap1 = DiasProporcionalV20A
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = 0
                        Else
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = 0
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                        End If
                        ' With the yearly collection, only the cap left after this year's EX21
                        ' bounds the exempt part. A used-up cap makes all of 21 taxed.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            Dim EXCONC As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                            Dim parcial As Double
                            If mPERIODO.IsAnioInicio Then
                                parcial = ExentoProporcional
                            Else
                                parcial = ExentoProporcional - EXCONC.AcumuladoAnual
                            End If
                            If parcial < 0 Then parcial = 0
                            If parcial > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If parcial > 0 Then
                                    .Item("EX21").Total = parcial
                                    .Item("21").Exento = parcial
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' Without the yearly collection, the full 15-day cap applies and the
                            ' premium is exempt up to it.
                            If .Item("21").Total > ExentoProporcional Then
                                .Item("EX21").Total = ExentoProporcional
                                .Item("21").Exento = ExentoProporcional
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the year-end bonus 30 up to the leaving date and splits it against a 30-day exempt
    ''' cap. A captured 30 is Cap1 days at SueldoDiario or the Cap2 amount. Otherwise, unless
    ''' ClaveFiniquito is EXTRA, each day from the year window start to FechaBaja, less F/P/X/S
    ''' absences, earns PrestacionAguinaldo / 365 days. 30 is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("30").Capturado = True Then
                            If Not .Item("30").Cap1 = 0 Then
                                .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                            Else
                                If Not .Item("30").Cap2 = 0 Then
                                    .Item("30").Total = .Item("30").Cap2
                                Else
                                    .Item("30").Total = 0
                                End If
                            End If
                        Else
                            ' For EXTRA, an uncaptured 30 keeps its prior Total, and only the
                            ' exempt split below is recomputed.
                            If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                                ''''FECHAS AGUINALDO
                                Dim Dias_Aguinaldo As Integer
                                Dim Prestacion_Aguinaldo As Double
                                Dim Monto_Aguinaldo As Double
                                Dim FechaInicioAguinaldo As Date
                                Dim rows As System.Data.DataRow()
                                Dim DiasAgui As Integer
                                ' Same year window as in p_20A: 1 January of the leaving year, or
                                ' the hire date if that is later.
                                FechaInicioAguinaldo = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                                If mFINIQUITO.FechaIngreso < FechaInicioAguinaldo Then
                                    FechaInicioAguinaldo = FechaInicioAguinaldo
                                Else
                                    FechaInicioAguinaldo = mFINIQUITO.FechaIngreso
                                End If
                                ''Eliminando Faltas
                                Dim DiasAusentismo As Integer = 0
                                Dim DiasIncaMat As Integer = 0
                                Dim tblAusentismos As System.Data.DataTable
                                tblAusentismos = mTRABAJADOR.GetAusentismos
                                Dim strBusqueda As String
                                If Not tblAusentismos Is Nothing Then
                                    strBusqueda = "(fecha_ausentismo>=#" & Format(FechaInicioAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                    Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                    rows = tblAusentismos.Select(strBusqueda)
                                    DiasAusentismo = rows.Length
                                End If
                                If Not gdtINCAPACIDADES Is Nothing Then
                                    strBusqueda = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & _
                                    Format(FechaInicioAguinaldo, "dd/MM/yyyy") & "' and fecha<='" & _
                                   Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                                    rows = gdtINCAPACIDADES.Select(strBusqueda)
                                    DiasIncaMat = rows.Length
                                End If
                                ' The days run from the window start to FechaBaja inclusive, less
                                ' the absence rows. Example: 1 January to 31 March in a non-leap
                                ' year gives 90 days; with 5 absences, 85 days.
                                ' PrestacionAguinaldo 15 then gives 85 * 15 / 365 ≈ 3.49 bonus
                                ' days in Cap1, and at SueldoDiario 400 a Total of about 1397.26.
                                Dias_Aguinaldo = DateDiff(DateInterval.Day, FechaInicioAguinaldo, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                                Dias_Aguinaldo = Dias_Aguinaldo - DiasAusentismo
                                Prestacion_Aguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                                DiasAgui = Dias_Aguinaldo
                                Monto_Aguinaldo = Prestacion_Aguinaldo * DiasAgui * mTRABAJADOR.SueldoDiario
                                .Item("30").Cap1 = Prestacion_Aguinaldo * DiasAgui
                                .Item("30").Total = Monto_Aguinaldo
                                ''''FIN PROCESO AGUINALDO
                            End If
                        End If
                        ' The cap is 30 days of UMA_Diario or SalarioMinimoDf, less the EX30
                        ' accumulated this year, floored at 0. Example: base 100 gives 3000; with
                        ' 1000 already exempt this year, 2000 remain.
                        Dim ExentoAguinaldo As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                        ' mANUALES is read without a Nothing check, so a missing yearly collection
                        ' ends the method in the catch after 30.Total has been set.
                        ExentoAguinaldo = ExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                        ExentoAguinaldo = IIf(ExentoAguinaldo < 0, 0, ExentoAguinaldo)

                        ' A 30 above the remaining cap is split at the cap. One below it is fully
                        ' exempt. A used-up cap makes it fully taxed. Example: remaining cap 2000
                        ' and Total 2500 give Exento 2000 and Gravado 500.
                        If .Item("30").Total > ExentoAguinaldo And ExentoAguinaldo > 0 Then
                            .Item("EX30").Total = ExentoAguinaldo
                            .Item("30").Exento = ExentoAguinaldo
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf .Item("30").Total < ExentoAguinaldo And ExentoAguinaldo > 0 Then
                            .Item("EX30").Total = .Item("30").Total
                            .Item("30").Exento = .Item("30").Total
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf ExentoAguinaldo = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets indemnity 32. A captured 32 takes Cap1 days at SueldoDiario, else the Cap2 or Cap3
    ''' amount. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
    ''' IndeminizacionDias and AntiguedadDias is used, in that order, and Cap1 holds the resulting
    ''' days. When all four are 0, an uncaptured 32 keeps its prior values. No exempt split is made
    ''' here; c_EXENTOS_INDEMNIZACION_ runs later in the run.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try

            With mCONCEPTOS.Item("32")
                ' ClaveFiniquito is compared to F05 without trimming. For F05 the Capturado flag
                ' is ignored, and the daily rate is the value already held in 32.Cap3 rather than
                ' SueldoDiario.
                If .Capturado = True _
                And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        ' A stored amount wins over months and days. Cap1 is then back-computed as
                        ' days: 12000 at SueldoDiario 400 gives 30.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If Not mFINIQUITO.IndemnizacionMeses = 0 Then
                                ' When IndemnizacionMeses is nonzero, the days are IndemnizacionMeses
                                ' times 30. Example: 3 months at 400 give 90 days and 36000.
                                .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * (mTRABAJADOR.SueldoDiario)
                            Else
                                If Not mFINIQUITO.IndeminizacionDias = 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * (mTRABAJADOR.SueldoDiario)
                                Else
                                    If Not mFINIQUITO.AntiguedadDias = 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * (mTRABAJADOR.SueldoDiario)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' On the F05 path, Cap3 must already hold the daily rate before this step.
                        ' Example: IndeminizacionDias 45 and Cap3 300 give Cap1 45 and Total
                        ' 13500.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If Not mFINIQUITO.IndemnizacionMeses = 0 Then
                                .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * (.Cap3)
                            Else
                                If Not mFINIQUITO.IndeminizacionDias = 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * (.Cap3)
                                Else
                                    If Not mFINIQUITO.AntiguedadDias = 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * (.Cap3)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Sets 32A and adds all of it to PGR3, with Exento 0. In the captured case, Cap1 is itself an
    ''' amount, not days: Cap1 or else Cap2 becomes Total. Otherwise the days are derived from
    ''' AntiguedadDias and Antiguedad and priced at SueldoDiario.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            With mCONCEPTOS
                Dim ExentoGratifRetiro As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If Not .Item("32A").Cap1 = 0 Then
                        .Item("32A").Total = .Item("32A").Cap1
                    Else
                        If Not .Item("32A").Cap2 = 0 Then
                            .Item("32A").Total = .Item("32A").Cap2
                        Else
                            .Item("32A").Total = 0
                        End If
                    End If
                Else
                    ' The two 365 factors cancel, so the days equal AntiguedadDias times
                    ' Antiguedad. Example: 20 and 5 give 100 days; at SueldoDiario 300, Total
                    ' 30000.
                    .Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    .Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                End If
                ' PGR3, not PGR1, receives 32A. The run calls this method after p_32_Indemnizacion
                ' and before c_EXENTOS_INDEMNIZACION_.
                .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' A captured 32B takes Cap1 as its amount. An uncaptured 32B is left untouched, and nothing is
    ''' split or added to a PGR total here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets seniority premium 33 with the daily rate capped at twice the base, which is UMA_Diario
    ''' when AplicaUma is SI and SalarioMinimoDf otherwise. A captured 33 prices Cap1 days at the
    ''' capped rate, else takes the Cap2 amount. An uncaptured 33 is computed only when Antiguedad
    ''' is 15 or more; below that it keeps its prior values. No exempt split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim ExentoPrimaAntig As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If Not .Item("33").Cap1 = 0 Then
                        ' Example: base 100 caps the rate at 200. Captured Cap1 12 gives 2400 for
                        ' SueldoDiario 350, but 1800 for SueldoDiario 150.
                        If mTRABAJADOR.SueldoDiario > (ExentoPrimaAntig * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (ExentoPrimaAntig * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * (mTRABAJADOR.SueldoDiario)
                        End If
                    Else
                        If Not .Item("33").Cap2 = 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0
                        End If

                    End If
                Else
                    ' Days are PrimaAntiguedad times Antiguedad, while Cap1 stores only
                    ' PrimaAntiguedad. Example: base 100, SueldoDiario 350, PrimaAntiguedad 12,
                    ' Antiguedad 16 give 200 * 192 = 38400.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        If mTRABAJADOR.SueldoDiario > (ExentoPrimaAntig * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (ExentoPrimaAntig * 2) * (mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad))
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Computes punctuality premium 40 as SueldoDiario times qualifying days times
    ''' PremioPuntualidadCp (CategoriaFactor C) or PremioPuntualidadSp. Any DIASF or DIASS day
    ''' cancels it. All of 40 is set as Gravado, but nothing is added to PGR1 here. A captured 40
    ''' takes the first nonzero of Cap1, Cap2 and Cap3 as an amount.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                        ) As Object
        Try
            Dim DIASNORMALES As Double

            Dim MontoxDia As Double
            Dim PerdioSeAplica As Double
            Dim c9 As Double = 1.16
            Dim ExentoPremioP As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")
                ' The day cap is 15 when the period category starts with Q and 6 otherwise.
                Dim TopeDiasxQ2 As Double = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    PerdioSeAplica = gPARAMS02.PremioPuntualidadCp
                Else
                    PerdioSeAplica = gPARAMS02.PremioPuntualidadSp
                End If
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Qualifying days add DVIG, the vacation days in 20.Cap1, DPEND, DIASC, DIASZ
                    ' and SEPD, and are capped before anything is subtracted.
                    DIASNORMALES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    'Quitamos mas de dos semanas.-
                    DIASNORMALES = IIf(DIASNORMALES > TopeDiasxQ2, TopeDiasxQ2, DIASNORMALES)

                    ' Subtractions come after the cap. So a Q period with 16 summed days and 2
                    ' DINCAP gives 15 - 2 = 13, not 14. The result is floored at 0.
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DINCAP").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASJ").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASR").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASS").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASX").Total
                    'quitamos los menores a cero
                    DIASNORMALES = IIf(DIASNORMALES < 0, 0, DIASNORMALES)

                    ' Example: 13 days at SueldoDiario 300 with a rate of 0.1 give 390.
                    MontoxDia = (mTRABAJADOR.SueldoDiario * DIASNORMALES)
                    .Total = MontoxDia * PerdioSeAplica
                    ' DIASS is both subtracted from the days above and part of this cancel test,
                    ' so any suspension day zeroes 40.
                    If (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total) > 0 Then
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes attendance premium 41 with the same day count as p_40_PremioPuntualidad_fin. The
    ''' days are priced on the base (UMA_Diario when AplicaUma is SI, else SalarioMinimoDf) instead
    ''' of SueldoDiario, times PremioAsistenciaCp (CategoriaFactor C) or PremioAsistenciaSp. There
    ''' is no DIASF or DIASS cancel rule, and all of 41 is set as Gravado.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                     ) As Object
        Try
            Dim xx As Double
            Dim DIASNORMALES As Double
            Dim ExentoPremioA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("41")
                Dim TopeDiasxQ As Double = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    DIASNORMALES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    'Quitamos mas de dos semanas.-
                    DIASNORMALES = IIf(DIASNORMALES > TopeDiasxQ, TopeDiasxQ, DIASNORMALES)

                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DINCAP").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASJ").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASR").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASS").Total
                    DIASNORMALES = DIASNORMALES - mCONCEPTOS.Item("DIASX").Total
                    'quitamos los menores a cero
                    DIASNORMALES = IIf(DIASNORMALES < 0, 0, DIASNORMALES)
                    ' Example: 5 qualifying days, base 100 and rate 0.1 give 41.Total 50.
                    xx = ExentoPremioA * DIASNORMALES
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = xx * (gPARAMS02.PremioAsistenciaCp)
                    Else
                        .Total = xx * (gPARAMS02.PremioAsistenciaSp)
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 44 fully exempt and starts EX44 with it. p_44A_LiquidacionFondoAhorroEmpresa must run
    ''' after this, because it adds to EX44 instead of setting it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    ' A captured 44 takes the first nonzero of Cap1, Cap2 and Cap3, all of it
                    ' exempt.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When saldo 54 exists, its balance starts 44. Otherwise 42 is added to
                    ' whatever 44 already held. Example: balance 5000 and 42 at 200 give 44 and
                    ' EX44 of 5200.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for 44A with saldo 54A, fully exempt. Its
    ''' exempt amount is added to EX44, so EX44 ends as the sum of 44 and 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    ' Uncaptured, both 44 and 44A include 42.Total. EX44 then carries 42 twice,
                    ' matching the doubled 42 in d_54B_DevFondoAhorroTrabajador.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes voucher concept 45 and its exempt cap ValesProporcion from the worked days. The
    ''' exempt figure is also written to 49.Exento and EX49. A captured 45, or one with a nonzero
    ''' Cap1, uses Cap1 as the amount. Otherwise 45 is a percentage of pay, limited to
    ''' ValesProporcion. Example: SueldoDiario 300, 10 days and 0.1 give 300, then the limit
    ''' applies.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                        ) As Object
        Try
            Dim DiasLaborados As Double
            Dim ValesProporcion As Double
            With mPERIODO
                With mTRABAJADOR
                    Dim mCONCEPTOSTmp As CLS_COLLECTION_CONCEPTOS
                    mCONCEPTOSTmp = mCONCEPTOS

                    '( VALES PROPORCIONALES )
                    Dim c9 As Double = 1.16

                    ' Worked days are DNOM + DFXV + DPEND + DIASC, less DINCAP, DIASF, DIASJ,
                    ' DIASM, DIAST, DIASP, DIASR, DIASS and DIASX.
                    DiasLaborados = CDbl(mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total)

                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DINCAP").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASF").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASJ").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASM").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIAST").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASP").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASR").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASS").Total
                    DiasLaborados = DiasLaborados - mCONCEPTOS.Item("DIASX").Total
                    ' With 0 or fewer worked days, nothing below runs, and 45, 49 and EX49 keep
                    ' whatever they held.
                    If DiasLaborados > 0 Then
                        '*** **** inicia calculo de la propocion de vales**** ***
                        Dim ValesDesp As Double
                        Dim DiasMes As Integer
                        ' The divisor is the number of days in FechaInicial's month, so the same
                        ' worked days give a higher limit in a 28-day month than in a 31-day one.
                        DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mUMA As Double = IIf(mCONCEPTOSTmp.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim DiasllaborablesMes As Double = mUMA * 30.4
                        ' The rounding used throughout this method rounds a fraction above 0.5 up
                        ' and truncates 0.5 or less. Example: base 103.74 * 30.4 = 3153.696
                        ' becomes 3154.
                        If DiasllaborablesMes - Decimal.ToDouble(Decimal.Truncate(DiasllaborablesMes)) > 0.5 Then
                            DiasllaborablesMes = Decimal.ToDouble(Decimal.Add(Decimal.Truncate(DiasllaborablesMes), 1))
                        Else
                            DiasllaborablesMes = Decimal.ToDouble(Decimal.Truncate(DiasllaborablesMes))
                        End If
                        ' Example: 3154 / 31 * 10 worked days = 1017.42, which truncates to
                        ' ValesProporcion 1017.
                        ValesProporcion = DiasllaborablesMes / DiasMes * DiasLaborados
                        If ValesProporcion - Decimal.ToDouble(Decimal.Truncate(ValesProporcion)) > 0.5 Then
                            ValesProporcion = Decimal.ToDouble(Decimal.Add(Decimal.Truncate(ValesProporcion), 1))
                        Else
                            ValesProporcion = Decimal.ToDouble(Decimal.Truncate(ValesProporcion))
                        End If
                        ' Exento is the smaller of 45 and ValesProporcion, and the excess of 45
                        ' becomes Gravado. Example: 45 at 1200 with a limit of 1017 gives Exento
                        ' 1017 and Gravado 183.
                        If mCONCEPTOSTmp.Item("45").Capturado = True Or mCONCEPTOSTmp.Item("45").Cap1 <> 0 Then
                            mCONCEPTOSTmp.Item("45").Total = mCONCEPTOSTmp.Item("45").Cap1
                            Dim Exento As Double = IIf(mCONCEPTOSTmp.Item("45").Total <= ValesProporcion _
                                                       , mCONCEPTOSTmp.Item("45").Total, ValesProporcion)
                            mCONCEPTOSTmp.Item("45").Exento = Exento
                            mCONCEPTOSTmp.Item("45").Gravado = mCONCEPTOSTmp.Item("45").Total - Exento
                            mCONCEPTOSTmp.Item("EX49").Total = Exento
                            ' 49 receives the same exempt figure as 45, and its Gravado is taken
                            ' from its own Total.
                            mCONCEPTOSTmp.Item("49").Exento = Exento
                            mCONCEPTOSTmp.Item("49").Gravado = mCONCEPTOSTmp.Item("49").Total - mCONCEPTOSTmp.Item("49").Exento
                        Else
                            ValesDesp = 0
                            mCONCEPTOSTmp.Item("45").Total = 0

                            Dim PorActual As Double = 0
                            ' The percentage is ValesDespensaSp when TipoTrabajador starts with S,
                            ' and ValesDespensaCp otherwise.
                            If Mid$(.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorActual = gPARAMS02.ValesDespensaSp
                            Else
                                PorActual = gPARAMS02.ValesDespensaCp
                            End If

                            ValesDesp = .SueldoDiario * DiasLaborados * PorActual
                            If ValesDesp - Decimal.ToDouble(Decimal.Truncate(ValesDesp)) > 0.5 Then
                                ValesDesp = Decimal.ToDouble(Decimal.Add(Decimal.Truncate(ValesDesp), 1))
                            Else
                                ValesDesp = Decimal.ToDouble(Decimal.Truncate(ValesDesp))
                            End If
                            'no se puede exceder a proporcional vales
                            If ValesDesp > ValesProporcion Then ValesDesp = ValesProporcion
                            ' ValesDesp is limited to ValesProporcion first, so in this branch
                            ' Exento equals Total and 45.Gravado is 0.
                            mCONCEPTOSTmp.Item("45").Total = ValesDesp
                            Dim Exento As Double = IIf(mCONCEPTOSTmp.Item("45").Total <= ValesProporcion _
                            , mCONCEPTOSTmp.Item("45").Total, ValesProporcion)
                            mCONCEPTOSTmp.Item("45").Exento = Exento
                            mCONCEPTOSTmp.Item("45").Gravado = mCONCEPTOSTmp.Item("45").Total - Exento
                            mCONCEPTOSTmp.Item("EX49").Total = Exento
                            mCONCEPTOSTmp.Item("49").Exento = Exento
                            mCONCEPTOSTmp.Item("49").Gravado = mCONCEPTOSTmp.Item("49").Total - mCONCEPTOSTmp.Item("49").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 49Y from the first nonzero of Cap1, Cap2 and Cap3 when captured. Otherwise it takes the
    ''' balance of saldo 64 when that exists. No exempt split or PGR1 change is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mCONCEPTOS.Item("49Y")
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        Else
                            If Not .Cap2 = 0 Then
                                .Total = .Cap2
                            Else
                                If Not .Cap3 = 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        If Not mSALDOS("64") Is Nothing Then
                            .Total = mSALDOS("64").Saldo
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 49Z is set, from the first nonzero of Cap1, Cap2 and Cap3. An uncaptured 49Z
    ''' keeps its previous Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mCONCEPTOS.Item("49Z")
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        Else
                            If Not .Cap2 = 0 Then
                                .Total = .Cap2
                            Else
                                If Not .Cap3 = 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 818 from Cap1 when captured. Otherwise it is three days of SueldoDiario capped at 350,
    ''' but only when the yearly 60 accumulation is nonzero. Example: SueldoDiario 100 gives 300;
    ''' SueldoDiario 150 gives 350.
    ''' </summary>
    Public Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            If .Item("818").Capturado = True Then
                                .Item("818").Total = .Item("818").Cap1
                            Else
                                ' The yearly 60 amount acts only as a switch. Any nonzero value
                                ' triggers the charge, and a zero one leaves 818 unchanged.
                                If Not mANUALES.Item("60").AcumuladoAnual = 0 Then
                                    .Item("818").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try
    End Function
    ''**********************************************************************************************
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Projects PGR1 onto DiasProyecta days and looks that amount up in tables 113 and 115.
        ' IMP1 is the 113 row's CuotaFija plus Excedente percent of the excess over
        ' LimiteInferior; CRED is the 115 row's CuotaFija. Both are scaled back to the paid days.
        ' Their difference goes to 51 when positive and to 51A otherwise. ProcesarCalculoFiniquito
        ' calls d_51_ISPT_ProyectaSUBSMen_FIN instead of this method.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            Dim tb1 As System.Data.DataTable
                            Dim LI1 As Double
                            Dim CF1 As Double
                            Dim EXC1 As Double
                            Dim PT1 As Double
                            Dim CRT As Double
                            Dim CRS As Double
                            Dim ISRpropAnua As Double
                            Dim ISR_NORMAL As Double
                            Dim Percepcion_Pta As Double
                            Dim ISR_NORMAL_dias_proyectados As Double
                            Dim DiasProyecta As Double
                            Dim RedondeaISR_NORMAL As Double
                            Dim REDREDONISR As Double
                            ' DiasProyecta is both the projection length and the divisor that
                            ' scales the table results back to the paid days.
                            DiasProyecta = gPARAMS02.DiasProyecta

                            Dim SumPercepciones As Double
                            Dim PgrAcum As Double = 0
                            Dim PgrImpo As Double = 0
                            Dim SumDias As Double = 0

                            '*************** PARA DIAS ************************
                            '***********AGREGADO PARA CALCULO ISR ******
                            SumPercepciones = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                            ' SumPercepciones counts days, not money: the DVIG, DVAC and DPEND of
                            ' this run.
                            PgrAcum = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            SumDias = SumPercepciones + PgrAcum
                            '-------------------------------------------------------------------------
                            'mes fin acumulado, el resto pago proporcional
                            If mPERIODO.IsMesFin Then
                                ' At month end, the month's accumulated PGR1 plus this run's PGR1
                                ' is used unprojected. Otherwise this run's PGR1 per paid day is
                                ' projected: PGR1 1500 over 5 days with DiasProyecta 30.4 gives
                                ' 9120. With no paid days the projected amount is 0.
                                PgrImpo = (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total)
                            Else
                                If SumPercepciones > 0 Then
                                    PgrImpo = (.Item("PGR1").Total / (SumPercepciones)) * DiasProyecta
                                Else
                                    PgrImpo = 0
                                End If
                            End If
                            ' A nonzero PGR1 Cap1, Cap2 or Cap3 replaces PGR1.Total and forces the
                            ' per-day projection, even at month end.
                            If Not .Item("PGR1").Cap1 = 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                PgrImpo = (.Item("PGR1").Total / SumPercepciones) * DiasProyecta

                            ElseIf Not .Item("PGR1").Cap2 = 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                PgrImpo = (.Item("PGR1").Total / SumPercepciones) * DiasProyecta
                            ElseIf Not .Item("PGR1").Cap3 = 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                PgrImpo = (.Item("PGR1").Total / SumPercepciones) * DiasProyecta
                            End If

                            '----------------------------------------------------------------------
                            Dim TipoImp113 As CLS_TABLAS_IMPUESTOS
                            Dim TipoImp114 As CLS_TABLAS_IMPUESTOS
                            Dim TipoImp115 As CLS_TABLAS_IMPUESTOS
                            ' Each table is looked up with the projected PgrImpo. The 113 row
                            ' feeds IMP1 and the 115 row's CuotaFija feeds CRED.
                            TipoImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PgrImpo)
                            TipoImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PgrImpo)
                            TipoImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PgrImpo)

                            LI1 = TipoImp113.LimiteInferior
                            CF1 = TipoImp113.CuotaFija
                            EXC1 = TipoImp113.Excedente / 100 ' para el calculo
                            ' Example: PgrImpo 9120, LimiteInferior 8000, Excedente 20 and
                            ' CuotaFija 700 give 700 + 1120 * 0.2 = 924 for the projected days,
                            ' and 924 / 30.4 * 5 ≈ 151.97 for a 5-day run.
                            PT1 = ((PgrImpo - LI1) * EXC1) + CF1
                            .Item("IMP1").Total = (PT1 / DiasProyecta) * SumPercepciones
                            ' Captured IMP1, CRED, 51 and 51A each override the computed figure.
                            ' An overridden IMP1 or CRED still feeds the difference below.
                            If .Item("IMP1").Capturado Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            End If
                            .Item("SUBS").Total = 0
                            CRT = TipoImp115.CuotaFija
                            .Item("CRED").Total = (CRT / DiasProyecta) * SumPercepciones
                            If .Item("CRED").Capturado Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            End If
                            ' A negative difference is stored as a negative 51A, and 51 is 0.
                            ' Example: IMP1 150 and CRED 180 give 51A of -30.
                            ISR_NORMAL = .Item("IMP1").Total - .Item("CRED").Total
                            If ISR_NORMAL > 0 Then
                                .Item("51").Total = ISR_NORMAL
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR_NORMAL
                            End If
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                            End If
                            If .Item("51A").Capturado Then
                                .Item("51A").Total = .Item("51A").Cap1
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the same collections and
    ''' AplicaPagoSubs. ProcesarCalculoFiniquito passes mFINIQUITO.AplicaPagoSubs, after
    ''' c_PGR1_PERCEPCION_GRAVADA_ and fnAplicaSaldoSyDeducciones have run.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean) As Object
        Try
            Call MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 52 as the sum of five parts. Each part is a rate from the newest dbPORCIMSS
    ''' row, times a daily amount derived from SueldoIntegrado, times a day count from this run's
    ''' day concepts. When SueldoDiario is at or below SalarioMinimoDf, the sum goes to PCOSM and 52
    ''' is 0. Otherwise it goes to 52, and 52A is set to 0. A captured 52 takes Cap1 instead.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                           ) As Object
        Try
            Dim SDI As Double
            Dim UMA As Double
            Dim SdoMinimo As Double
            Dim rows As System.Data.DataRow()
            'Sueldo necesario para el imss
            Dim porcent_cpt As Double
            Dim porcent_pdt As Double
            Dim porcent_crpt As Double
            Dim porcent_ivt As Double
            Dim porcent_cvt As Double
            Dim porcent_ivat As Integer
            Dim porcent_cvat As Integer
            Dim pct_cpt As Double
            Dim pct_pdt As Double
            Dim pct_crpt As Double
            Dim pct_ivt As Double
            Dim pct_cvt As Double
            Dim DiasCpt As Double
            Dim DiasPdt As Double
            Dim DiasCrpt As Double
            Dim DiasIvt As Double
            Dim DiasCvt As Double
            Dim Nodias As Double


            With mPERIODO
                With mCONCEPTOS
                    UMA = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    SdoMinimo = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'Aplica para SMG Pago Conceptos/ Catorcenas
                    Nodias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim Dias_Imss As Double
                    Dim Dias_PermisoS As Double
                    Dias_Imss = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
                    Dias_Imss = Dias_Imss - (mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                    If Dias_PermisoS >= 7 Then
                        Dias_Imss = Dias_Imss - 7
                    Else
                        Dias_Imss = 0
                    End If

                    Dim Dias_AusentismoPerio As Double = .Item("DAUS").Total
                    Dim Dias_AusentismoFin As Double = Dias_Imss + Dias_AusentismoPerio

                    Dias_AusentismoFin = IIf(Dias_AusentismoFin < 0, 0, Dias_AusentismoFin)
                    ' OJO HARDCODEADO
                    Dias_AusentismoFin = 0
                    ' SDI first holds a day count: DNOM + DPEND + DIASC + SEPD + DFXV + DPXP +
                    ' DIASZ. The per-part day counts below are taken from it before SDI is reused
                    ' for SueldoIntegrado.
                    SDI = .Item("DNOM").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                    Dim DiasTope As Double
                    DiasTope = 0
                    'AGREGADO CONFIANZA
                    If Nodias = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        DiasTope = 1
                    End If

                    ' The cpt, pdt and crpt days are that count less DINCAP, DIASM and DIAST. The
                    ' ivt and cvt days also lose this run's DAUS. Example: 15 days with 2 DINCAP
                    ' and 1 DAUS give 13 and 12.
                    DiasCpt = SDI - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    DiasPdt = SDI - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    DiasCrpt = SDI - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    DiasIvt = SDI - Dias_AusentismoPerio - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    DiasCvt = SDI - Dias_AusentismoPerio - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                    ' A captured 52 takes Cap1 and skips the rate lookup, so neither 52A nor PCOSM
                    ' is touched.
                    If .Item("52").Capturado Then
                        .Item("52").Total = .Item("52").Cap1
                    Else
                        ' From here on SDI is the daily SueldoIntegrado, and every rate applies to
                        ' it or to a multiple of the base.
                        SDI = mTRABAJADOR.SueldoIntegrado
                        ' Rates come from the newest dbPORCIMSS row dated no later than the
                        ' period's start. With no row, every rate stays 0.
                        rows = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If rows.Length > 0 Then
                            Dim dr As DataRow = rows(0)
                            ' IsDBNull guards each column, so a null rate stays 0 and drops that
                            ' part from the sum.
                            porcent_cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                            porcent_pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                            porcent_crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                            porcent_ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                            porcent_cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                            porcent_ivat = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                            porcent_cvat = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                        End If
                        'EG
                        pct_cpt = (SDI - (UMA * 3)) * (porcent_cpt / 100) * DiasCpt
                        ' The cpt part applies only to the portion of SueldoIntegrado above three
                        ' days of the base. Below that the product is negative and floored at 0.
                        ' Example: SueldoIntegrado 500, base 100, rate 1.1 and 13 days give 200 *
                        ' 0.011 * 13 = 28.6.
                        If pct_cpt < 0 Then pct_cpt = 0
                        'Prestaciones Dinero
                        pct_pdt = (SDI * (porcent_pdt / 100)) * DiasPdt
                        'Riesgo de trabajo
                        pct_crpt = (SDI * (porcent_crpt / 100)) * DiasCrpt
                        'Invalidez y vida
                        If mTRABAJADOR.SueldoIntegrado >= (porcent_cvat * UMA) Then
                            ' ivt is charged on SueldoIntegrado, or on porcent_cvat times the base
                            ' once SueldoIntegrado reaches that. cvt works the same way with
                            ' porcent_ivat. Both multiples are Integers, so fractional table
                            ' values are rounded when read. Example: multiple 25, base 100 and
                            ' SueldoIntegrado 3000 cap the amount at 2500.
                            pct_ivt = (UMA * porcent_cvat) * (porcent_ivt / 100) * DiasIvt
                        Else
                            pct_ivt = (mTRABAJADOR.SueldoIntegrado * (porcent_ivt / 100)) * DiasIvt
                        End If
                        If mTRABAJADOR.SueldoIntegrado >= (porcent_ivat * UMA) Then
                            pct_cvt = (UMA * porcent_ivat) * (porcent_cvt / 100) * DiasCvt
                        Else
                            pct_cvt = (mTRABAJADOR.SueldoIntegrado * (porcent_cvt / 100)) * DiasCvt
                        End If
                        If pct_cpt < 0 Then pct_cpt = 0
                        ' The SueldoDiario test uses SalarioMinimoDf even when the base above is
                        ' UMA_Diario.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("52").Total = 0
                            .Item("PCOSM").Total = pct_cpt + pct_pdt + pct_crpt + pct_ivt + pct_cvt
                        Else
                            .Item("52").Total = pct_cpt + pct_pdt + pct_crpt + pct_ivt + pct_cvt
                            .Item("52A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 53 is Cap1 when captured. Otherwise it copies 45.Total, so p_45_ValesDespensa_FIN
    ''' must run first, as it does in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1

                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 54B from the first nonzero of Cap1, Cap2 and Cap3 when captured. Otherwise, when saldo
    ''' 54 exists, it is saldos 54 and 54A plus twice 42.Total, less the 54B accumulated this year.
    ''' Example: 5000 + 5000 + 2 * 200 - 1000 = 9400. Without saldo 54, an uncaptured 54B keeps its
    ''' prior value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mPERIODO
                ' The yearly 54B figure is read before the branch, so mANUALES is used even when
                ' 54B is captured.
                Dim TodoAcumul As Double = mANUALES.Item("54B").AcumuladoAnual
                With mCONCEPTOS
                    With mCONCEPTOS.Item("54B")
                        If .Capturado Then
                            If Not .Cap1 = 0 Then
                                .Total = .Cap1
                            Else
                                If Not .Cap2 = 0 Then
                                    .Total = .Cap2
                                Else
                                    If Not .Cap3 = 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else

                            If Not mSALDOS("54") Is Nothing Then
                                .Total = (mSALDOS("54").Saldo) + mSALDOS("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - TodoAcumul
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes credit deduction 56 for TipoCredito 1 to 4 when Tipo_mov_infonavit is not 1;
    ''' Tipo_mov_infonavit 1 sets 56 to 0. Types 1 and 4 charge FactorVSM percent of SueldoIntegrado
    ''' per day. Type 2 spreads ValorCredito over the days of the month. Type 3 prices ValorCredito
    ''' times the base over Dias_Bim. Any other TipoCredito leaves 56 unchanged. A captured 56 takes
    ''' the first nonzero Cap.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                      ) As Object
        Dim VSM As Double = 0
        Dim VSMENS As Double = 0
        Dim FactorVSM As Double
        Dim SdoMinimo As Double
        Dim DiasMes As Double


        Try
            With mPERIODO
                ' DiasMes is the number of days in FechaInicial's month and is the divisor for
                ' type 2.
                DiasMes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                Dim DiasTrabajador As Double

                Dim DiasFaltante As Double
                With mCONCEPTOS.Item("56")
                    If .Capturado = True Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        Else
                            If Not .Cap2 = 0 Then
                                .Total = .Cap2
                            Else
                                If Not .Cap3 = 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' This test decides between computing and zeroing. The type tests below
                        ' then choose the formula.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then 'infonavit
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 _
                            Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.InfonavitProporcional = True Then

                                    ' With InfonavitProporcional, the days are
                                    ' DiasCalculoInfonavit plus DFXV, less one day per gdtFALTAS
                                    ' row of types F, O, P, R and S, and per gdtINCAPACIDADES row
                                    ' of types I, M and T, dated from FechaIniciaCredito to
                                    ' FechaFinal. The result is floored at 0.
                                    DiasTrabajador = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                    Dim rows As System.Data.DataRow()
                                    Dim strBusqueda As String

                                    strBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") _
                                    & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    rows = gdtFALTAS.Select(strBusqueda)
                                    Dim DiasNoTrabajados As Integer = rows.Length

                                    strBusqueda = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    rows = gdtINCAPACIDADES.Select(strBusqueda)
                                    DiasNoTrabajados = DiasNoTrabajados + rows.Length

                                    DiasTrabajador = DiasTrabajador - DiasNoTrabajados

                                    If DiasTrabajador <= 0 Then
                                        DiasTrabajador = 0
                                    End If
                                Else
                                    ' Otherwise the days are this run's DVIG, DIASC, DPEND, SEPD,
                                    ' DFXV and 20.Cap1, less DAUS and DINCAP.
                                    DiasTrabajador = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("20").Cap1
                                    DiasTrabajador = DiasTrabajador - (mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total)
                                End If

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' Credits granted on or before the fixed cutoff date take
                                    ' FactorVSM from the gdtDESCUENTOsINFONAVIT row whose range
                                    ' holds SueldoIntegrado divided by the base. A ValorCredito of
                                    ' 20, 25 or 30 selects the matching column. Any other
                                    ' ValorCredito, and any later credit, uses ValorCredito
                                    ' itself. With no matching row, FactorVSM stays 0 and so does
                                    ' 56.
                                    If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                        SdoMinimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        Dim DesInf As Double
                                        DesInf = mTRABAJADOR.SueldoIntegrado / SdoMinimo
                                        Dim rows2 As System.Data.DataRow()
                                        rows2 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & DesInf _
                                        & " AND Rango_superior >= " & DesInf)
                                        If rows2.Length > 0 Then
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                FactorVSM = CDbl(rows2(0).Item("20%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                FactorVSM = CDbl(rows2(0).Item("25%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                FactorVSM = CDbl(rows2(0).Item("30%"))
                                            Else
                                                FactorVSM = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        FactorVSM = mTRABAJADOR.ValorCredito
                                    End If
                                    ' Example: FactorVSM 20, SueldoIntegrado 400 and 15 days give
                                    ' 20 * 6000 / 100 = 1200.
                                    .Total = (FactorVSM * (mTRABAJADOR.SueldoIntegrado * DiasTrabajador)) / 100
                                    VSMENS = ((mTRABAJADOR.SueldoIntegrado * DiasMes) * (FactorVSM / 100))

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Fijo mensual
                                    If DiasMes > 0 Then
                                        ' Example: ValorCredito 3100 in a 31-day month over 15
                                        ' days gives 1500.
                                        .Total = mTRABAJADOR.ValorCredito / DiasMes * DiasTrabajador
                                        VSM = mTRABAJADOR.ValorCredito

                                        VSMENS = (VSM / 30) * DiasMes
                                    Else
                                        .Total = 0
                                        VSMENS = 0
                                    End If
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'VSM
                                    SdoMinimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Example: base 100, ValorCredito 15, Dias_Bim 61 and 15 days
                                    ' give 3000 / 61 * 15 ≈ 737.70.
                                    .Total = ((SdoMinimo * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * DiasTrabajador
                                    VSM = (SdoMinimo * mTRABAJADOR.ValorCredito)
                                    VSMENS = (VSM / 30) * DiasMes
                                End If
                            End If


                        Else
                            .Total = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets deduction 59. A captured 59 takes Cap1, or 0 when Cap1 is 0. Otherwise, when
    ''' DescuentoComedor is on and the employee's uso_comedor does not start with N, 59 is
    ''' gPARAMS02.Alimentos per canteen day, and the days are kept in Cap2. Example: Alimentos 30
    ''' and 5 days give 150.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Umatmp As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mAlimentos As Double = Umatmp * 2 * 1.2
                        Dim rows As System.Data.DataRow()
                        Dim DiasComedor As Integer
                        Dim TopeDiasComedor As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                        Dim StrUsoComedor As String
                        .Item("59").Total = 0
                        If .Item("59").Capturado Then
                            If Not .Item("59").Cap1 = 0 Then
                                .Item("59").Total = .Item("59").Cap1
                            Else
                                .Item("59").Total = 0
                            End If
                        Else
                            ' Canteen days add DVIG, 20.Cap1, DPEND, DIASC and DIASZ, are capped
                            ' at 15 (category Q) or 6, and then lose DINCAP, DFXV, DIASM and
                            ' DIAST. DiasComedor is an Integer, so fractional sums are rounded.
                            DiasComedor = .Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                            DiasComedor = IIf(DiasComedor > TopeDiasComedor, TopeDiasComedor, DiasComedor)
                            DiasComedor = DiasComedor - (.Item("DINCAP").Total + .Item("DFXV").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                            .Item("59").Cap2 = DiasComedor

                            StrUsoComedor = ""
                            ' With no row, or a null uso_comedor, the string stays empty. An empty
                            ' value does not start with N, so the deduction applies.
                            rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            If rows.Length > 0 Then
                                StrUsoComedor = IIf(Not IsDBNull(rows(0)("uso_comedor")), rows(0)("uso_comedor"), "")
                            End If
                            ' Only a value starting with N, in any letter case, exempts the
                            ' employee. Blank spaces around it are trimmed first.
                            If gPARAMS02.DescuentoComedor = True And Mid$(StrUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                                .Item("59").Total = (gPARAMS02.Alimentos * DiasComedor)
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasEG As Integer = 0
                        Dim DiasEG2 As Integer = 0
                        ' Calculo de las incapacidades 
                        If .Item("DINCAP").Capturado = True Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim rows As System.Data.DataRow()
                                Dim strBusqueda As String
                                Dim FechaCorteInicialTE As Date
                                Dim FechaCorteFinalTE As Date
                                ' TipoCorteIncapacidades A selects the period's cut-off dates. Any
                                ' other value selects the paid dates FechaInicial and FechaFinal.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaCorteInicialTE = mPERIODO.FechaCorteInicial
                                    FechaCorteFinalTE = mPERIODO.FechaCorteFinal
                                Else    'Pagada
                                    FechaCorteInicialTE = mPERIODO.FechaInicial
                                    FechaCorteFinalTE = mPERIODO.FechaFinal
                                End If
                                ' A FechaUltimoMov inside the window moves its start to that date,
                                ' so earlier rows in the window are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= FechaCorteInicialTE And mTRABAJADOR.FechaUltimoMov <= FechaCorteFinalTE Then
                                    FechaCorteInicialTE = mTRABAJADOR.FechaUltimoMov
                                End If
                                strBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicialTE, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinalTE, "dd/MM/yyyy") & "') and (tipo ='I')"
                                rows = gdtFALTAS.Select(strBusqueda)
                                DiasEG = rows.Length
                                ' A period category starting with S turns 6 or more days into 7.
                                ' Example: 6 rows give 7; 5 rows stay 5.
                                If Mid$(mPERIODO.Categoria.Trim, 1, 1) = "S" And DiasEG >= 6 Then
                                    DiasEG = 7
                                End If
                                .Item("DINCAP").Cap1 = DiasEG
                                .Item("DINCAP").Total = DiasEG
                            End If
                            'Fin incapacidades
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVIG worked days as DiasTrabajados less DVAC, floored at 0. A nonzero or captured Cap1
    ''' overrides this. With PagoConfianza, a month-end period of 15 or more days, for a
    ''' TipoTrabajador other than SA with more than 15 days worked, caps the days at 15 less DVAC.
    ''' Example: 16 days worked and DVAC 3 give 12. ProcesarCalculoFiniquito calls
    ''' c_DVIG_DiasTrabajados instead of this.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                  ) As Object

        Dim mDvig As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            'Pago Confianza
                            If gPARAMS02.PagoConfianza = True Then
                                If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim tblAusentismos As System.Data.DataTable
                        Dim rows As System.Data.DataRow()
                        Dim strBusqueda As String
                        Dim DiasAusent As Integer

                        Dim iMesAnterior As Integer
                        Dim mFechaCorteIN As Date
                        Dim mFechaCorteFN As Date
                        Dim iYearAnterior As Integer
                        ' The previous month wraps from 1 to 12 of the year before. The "23/m/y"
                        ' and "22/m/y" strings are read day first, so under a culture that puts
                        ' the month first the conversion throws and the catch runs before DAUS is
                        ' set.
                        iMesAnterior = mPERIODO.FechaCorteFinal.Month.ToString - 1
                        iYearAnterior = mPERIODO.FechaCorteFinal.Year.ToString
                        If iMesAnterior <= 0 Then
                            iMesAnterior = 12
                            iYearAnterior = iYearAnterior - 1
                        End If
                        mFechaCorteIN = "23/" & iMesAnterior & "/" & iYearAnterior
                        mFechaCorteFN = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString
                        tblAusentismos = mTRABAJADOR.GetAusentismos


                        If Not tblAusentismos Is Nothing Then
                            ' Absences of types F, I, O, P, R, S and PE between FechaCorteInicial
                            ' and FechaCorteFinal count one day per row. With no table, the count
                            ' is 0.
                            strBusqueda = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            rows = tblAusentismos.Select(strBusqueda)
                            DiasAusent = rows.Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = DiasAusent
                        ' DAUS comes off DVIG, floored at 0, so this must run after DVIG is set. A
                        ' second call subtracts the absences again.
                        .Item("DVIG").Total -= .Item("DAUS").Total
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net TOTA, which is PERC less DEDU, to whole units. The rounding difference goes
    ''' to REDO and is added to DEDU, so PERC less DEDU equals the rounded TOTA. Example: a net of
    ''' 1234.56 becomes 1235, REDO is -0.44, and DEDU drops by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                'total nomina
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                ' Math.Round rounds halves to even, so a net of 1234.50 becomes 1234 and REDO
                ' 0.50.
                Dim TotaRedondeoTRX = Math.Round(.Item("TOTA").Total, 0)
                Dim REDONDTMP As Double = .Item("TOTA").Total - TotaRedondeoTRX
                REDONDTMP = Math.Round(REDONDTMP, 2)
                .Item("REDO").Total = REDONDTMP
                .Item("TOTA").Total = TotaRedondeoTRX
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so that its failures are reported under this method's name.
    ''' The run calls it after 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole calculation in a fixed order, and the data flow through mCONCEPTOS depends on
    ''' that order. Day counters come first because the earnings read DVIG, DPEND, DINCAP and the
    ''' other day concepts. Earnings follow, then the totals, deductions and closing steps. The
    ''' steps defined in this class each catch their own errors, so one failure does not stop the
    ''' run.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mFINIQUITO As CLS_FINIQUITO,
                                                       ByVal LiqPrestamos As Boolean
                                                    )
        Try
            '***INICIAMOS CALCULOS DE FINIQUITO********************************************************************
            'DIAS NORMALES, CAPTURADOS Y FALTAS*****************************************************************************

            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DINCAP is set here by the FIN counter and handled again by c_DINCAP_DiasIncapacidad
            ' after c_DNOM_DiasDeNomina.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day-count variants called here are c_DAUS_DiasDeAusentismos and
            ' c_DVIG_DiasTrabajados. The c_DAUS_DiasAusentismos_FIN and c_DVIG_DiasTrabajados_FIN
            ' methods of this class are not called in this run.
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '*** PERCEPCIONES *****

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_05_DiasPendientesFIN sets DPEND here, before the premium, voucher, canteen, credit
            ' and 52 steps that add DPEND into their day counts.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '-----------------------------------------------------------------------------------



            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime is priced here, and its taxed shares are added to PGR1 before
            ' c_PGR1_PERCEPCION_GRAVADA_ runs further down.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Keep 20, 20A and 21 in this order. Both 21 methods read 20.Total and 20A.Total, and
            ' the proportional premium also reads the days p_20A_VacacionesProporcion stores in
            ' 20A.Cap1.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Aguinaldo proporcional
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '***INDEMNIZACION ************************************************************************************
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '****PRIMA ANTIGUEDAD
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The indemnity concepts 32, 32A, 32B and 33 are all set above, before this exempt
            ' step.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 44 must precede 44A, because 44 sets EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '****45  VALES
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '56B
            d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Percepciones Post
            ' fnAplicaPercepciones sits between the two p_890Z_AJUSTE_ calls and receives the same
            ' "F" flag as p_01_Sueldo.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Percepciones Post

            '*****************************************************************************************************
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '*****************************************************************************************************
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '51 y 52........................Proceso de deducciones .....

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'Proceso para calcular el ISR de Finiquito
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' These 51 steps follow d_51_ISPT_ProyectaSUBSMen_FIN, which receives AplicaPagoSubs
            ' from mFINIQUITO.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' d_52_Imss_fin reads this run's day concepts, including DAUS, DINCAP, DIASM and
            ' DIAST, so it must stay after the day pass above.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '*** Notas de consumo
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Deducciones Post

            '*****************************************************************************************************
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ runs a second time, after every deduction and provision step,
            ' followed by c_DEDU_DEDUCCIONES_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'CALCULA PORCENTAJE DE SALARIO NOMINAL
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
