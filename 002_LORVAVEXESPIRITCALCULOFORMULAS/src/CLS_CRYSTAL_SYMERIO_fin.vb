' Computes the concepts of one worker's final settlement and writes every result into the shared
' concept collection instead of returning it. ProcesarCalculoFiniquito drives the run in a fixed
' order: day counters first, then perceptions, exemption splits, the aggregate and taxable totals,
' ISPT chosen by a parameter, deductions, provisions and a final PERC and DEDU pass. Most
' perceptions follow one pattern. A captured value (Capturado with Cap1, Cap2 or Cap3) wins;
' otherwise the amount is derived from the worker, the period or the settlement record and then
' split into Exento and Gravado. Exempt parts build up in EXxx concepts and EXEN, and taxable
' parts in PGR1, PGR2 or PGR3, so later concepts see whatever earlier ones added. Every method
' here catches its own exceptions and shows them in a message box, so a failing concept leaves
' partial values and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_CAPTURA
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Convert

''' <summary>
''' Inherits CLS_CRYSTAL_SYMERIO. The calls made through Me in ProcesarCalculoFiniquito to methods
''' not declared here, such as p_01_Sueldo or d_52_Imss, come from that class hierarchy. The
''' Overridable methods here can be replaced by a derived class.
''' </summary>
Public Class CLS_CRYSTAL_SYMERIO_fin
    Inherits CLS_CRYSTAL_SYMERIO

    Private OPERACION As String

    ''' <summary>
    ''' Prices overtime concept 10 at twice the hourly rate and concept 11 at three times it, and
    ''' prices concepts 17 and 18 at twice the daily pay. Concepts 10, 17 and 18 then share one
    ''' exemption limit, used in that order. Their exempt parts go to EX10, EX17 and EX18 and
    ''' finally to EXEN, and every taxable part goes to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim i As Integer
                Dim SMDFD, LimiteExento As Double

                'GRAVADO 
                .Item("10").Total = 0
                ' Totals of 10, 11 and EX10 start from zero so a repeated run does not add to old
                ' values. EX10 must be zero when 10 is not captured, because 17 and 18 subtract it
                ' from the shared limit.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' When 10's Cap1 is 9 or more, i doubles the limit: Cap1 of 8 gives i = 1 and Cap1
                ' of 9 gives i = 2. The same i is used for 17 and 18, so their limit also follows
                ' 10's Cap1.
                i = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' LimiteExento is five times the GetSalarioMinimo_ value, times i. With 200
                    ' and i = 1 the limit is 1,000.
                    SMDFD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LimiteExento = SMDFD * 5 * i
                    ' A nonzero Cap1 counts as hours at twice the hourly rate, which is the daily
                    ' pay over 8; otherwise Cap2 is taken as an amount. Daily pay 400 gives 50 an
                    ' hour and 100 per double hour, so 5 hours give 500.
                    If .Item("10").Cap1 <> 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' When the daily pay is at or below the GetSalarioMinimo_ value, the whole
                    ' amount is exempt and nothing goes to PGR1.
                    If mTRABAJADOR.SueldoDiario <= SMDFD Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above that value, half the amount is exempt up to LimiteExento. With 500
                        ' and a limit of 1,000, 250 is exempt and 250 goes to PGR1. With 3,000,
                        ' half is 1,500, which is over the limit, so 1,000 is exempt and 2,000
                        ' goes to PGR1.
                        If .Item("10").Total / 2 <= LimiteExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteExento
                            .Item("PGR1").Total += (.Item("10").Total - LimiteExento)
                            .Item("10").Exento = LimiteExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 is Cap1 hours at three times the hourly rate, and all of it is
                ' taxable. Daily pay 400 and 2 hours give 300. Unlike 10, it has no Cap2 fallback.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                'DOBLEs
                If .Item("17").Capturado Then
                    ' Concept 17 recomputes the same limit. It prices Cap1 at twice the daily pay,
                    ' or takes Cap2 as an amount, so Cap1 of 3 at daily pay 400 gives 2,400.
                    SMDFD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LimiteExento = SMDFD * 5 * i
                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= SMDFD Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concept 17 can only use what EX10 left of the limit. With a limit of
                        ' 1,000, EX10 at 250 and 17 at 2,400, half of 17 is 1,200, which is more
                        ' than the 750 left. EX17 is then 750 and 1,650 goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= LimiteExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = LimiteExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimiteExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If

                End If

                If .Item("18").Capturado Then
                    SMDFD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LimiteExento = SMDFD * 5 * i
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= SMDFD Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 gets only what EX10 and EX17 together left of the limit. In
                        ' the example above nothing is left, so EX18 is 0 and all of 18 goes to
                        ' PGR1.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimiteExento Then

                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                    End If

                End If

                ' EXEN is a running total shared with other concepts, so the three exempt parts
                ' are added to it rather than assigned.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    'Funcion 19 primadominical
    Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices concept 19 in one of three ways. Cap3 is a ready amount. Cap2 is a day count
        ' priced at daily pay times gPARAMS02.PrimaDominical. Cap1 is the same kind of count, but
        ' only for workers not excluded by type, department, position or rest day. The exempt part
        ' is one GetSalarioMinimo_ value per counted day: the Cap3 and Cap2 cases count with Cap2,
        ' the Cap1 case with Cap1. The excess goes to PGR1.
        Dim SMD As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim PGRDIAS As Double
                        PGRDIAS = .Item("DVIG").Total - .Item("DAUS").Total

                        ' The block runs when any capture field is nonzero, even if Capturado is
                        ' False. Cap3 takes precedence over Cap2, and Cap2 over Cap1.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                            If .Item("19").Cap3 <> 0 Then
                                .Item("19").Total = .Item("19").Cap3
                                SMD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                ' In this branch the exemption limit is the GetSalarioMinimo_
                                ' value times Cap2. A Cap3 amount captured with Cap2 at zero
                                ' therefore has no exempt part, and all of it goes to PGR1.
                                If .Item("19").Total > SMD * .Item("19").Cap2 Then
                                    .Item("EX19").Total = SMD * .Item("19").Cap2
                                    .Item("PGR1").Total += (.Item("19").Total - SMD * .Item("19").Cap2)
                                    .Item("19").Exento = SMD * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                SMD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' Cap2 of 2 at daily pay 400 with PrimaDominical 0.25 gives 200.
                                ' Against a value of 150 the limit is 300, so all 200 is exempt.
                                If .Item("19").Total > SMD * .Item("19").Cap2 Then
                                    .Item("EX19").Total = SMD * .Item("19").Cap2
                                    .Item("PGR1").Total += (.Item("19").Total - SMD * .Item("19").Cap2)
                                    .Item("19").Exento = SMD * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' Each exclusion list is a comma list from gPARAMS02. Spaces are
                                ' removed and both the list and the key are wrapped in commas, so
                                ' only whole entries match. List "A1, B2" becomes ",A1,B2,", and
                                ' key B2 matches as ",B2,", while key B does not. An empty key
                                ' skips its check.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    ' An excluded worker leaves the function here. The EXEN update
                                    ' at the end is skipped and concept 19 keeps its entry values.
                                    Exit Function
                                ElseIf mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    Exit Function
                                ElseIf mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    Exit Function
                                ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                Else
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    SMD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > SMD * .Item("19").Cap1 Then
                                        .Item("EX19").Total = SMD * .Item("19").Cap1
                                        .Item("PGR1").Total += (.Item("19").Total - SMD * .Item("19").Cap1)
                                        .Item("19").Exento = SMD * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If

                        ' Reached on every path except the four exclusions above, adding EX19 to
                        ' the shared EXEN total.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
        End Try
    End Function

    '20A
    Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        ' Computes the proportional vacation days and pay of concept 20A. A captured value wins.
        ' Otherwise, settlements not keyed F09 accrue days since the last anniversary, and F09
        ' looks up a day count by whole years of service. Afterwards DVAC receives the days.
        ' Concept 21 is seeded with them when it holds no capture, so p_21_PRIMA_VACACIONAL_FIN_,
        ' which runs next, takes its captured path.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' A captured Cap1 is days at daily pay, and Cap2 is an amount. Either way the whole
            ' total is taxable and is added to PGR1.
            If oConceptos.Item("20A").Capturado Then
                If oConceptos.Item("20A").Cap1 <> 0 Then
                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
                Else
                    oConceptos.Item("20A").Total = oConceptos.Item("20A").Cap2
                End If
                oConceptos.Item("PGR1").Total += oConceptos.Item("20A").Total
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                Dim i As Integer
                Dim tVACACIONES_PROPORCION, DiasCapturaAnt, Factor As Double
                Dim AnioVacaciones As Date
                tVACACIONES_PROPORCION = 0

                DiasCapturaAnt = 0
                'Validar si la fecha de baja es menor al ultimo aniversario, para indicarle que regrese un año
                AnioVacaciones = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                ' If the leaving date falls before the anniversary fnUltimoAniversario returns for
                ' the hire date, the window starts one year earlier.
                If mFINIQUITO.FechaBaja < AnioVacaciones Then
                    AnioVacaciones = DateAdd(DateInterval.Year, -1, AnioVacaciones)
                End If

                ' i counts both ends. Anniversary 1 March and leaving 30 April give 60 + 1 = 61
                ' days. With PrestacionVacaciones 12, the days earned are 12 / 365 × 61 ≈ 2.005,
                ' and at daily pay 400 the amount is about 802.19.
                i = DateDiff(DateInterval.Day, AnioVacaciones, mFINIQUITO.FechaBaja) + 1
                Factor = oTRABAJADOR.PrestacionVacaciones / 365

                tVACACIONES_PROPORCION += DiasCapturaAnt
                tVACACIONES_PROPORCION += Factor * i

                Dim dblTmpVacaciones, dblTmpPrima As Double

                dblTmpVacaciones = tVACACIONES_PROPORCION * oTRABAJADOR.SueldoDiario
                dblTmpPrima = (dblTmpVacaciones + oConceptos.Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the computed days so DVAC and concept 21 below read
                ' days, not money.
                oConceptos.Item("20A").Cap1 = tVACACIONES_PROPORCION
                oConceptos.Item("20A").Total = dblTmpVacaciones

                oConceptos.Item("PGR1").Total += dblTmpVacaciones
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

                ' Clearing 21's Cap1 and Capturado here makes the seeding step below copy these
                ' days into 21 unless 21 has a Cap3.
                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                Dim mDIA As Integer
                Dim mAÑO As Integer
                Dim VAC_DIF As Double
                'FECHA DE INGRESO()... DIAS DESDE FECHA DE INGRESO DEL TRABAJADOR HASTA LA FECHA DE BAJA
                mDIA = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                ' Whole years of service are the days from hire to leaving, both ends counted,
                ' divided with integer division and floored at 1. 400 days give 1 year, 800 give
                ' 2, and 200 give 0, which is raised to 1.
                mAÑO = (mDIA \ 365)
                mAÑO = Convert.ToInt32(Decimal.Truncate(mAÑO))
                mAÑO = IIf(mAÑO <= 0, 1, mAÑO)
                VAC_DIF = 0

                ' FactoresDiferentes is queried with the company key, the fixed codes "SAE" and
                ' "SA" and the year count. Only the first row's VACACIONES_DIF is used, and a
                ' Nothing table or a DBNull value gives 0 days. A table with no rows makes Rows(0)
                ' throw, which the Catch reports.
                Dim DatosVacacionesDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAÑO)
                If DatosVacacionesDif IsNot Nothing Then
                    Dim fila As DataRow = DatosVacacionesDif.Rows(0)
                    VAC_DIF = IIf(Not IsDBNull(fila("VACACIONES_DIF")), fila("VACACIONES_DIF"), 0)
                End If

                oConceptos.Item("20A").Cap1 = VAC_DIF

                ' The total is Cap1 days at daily pay. Unlike the captured and accrued branches,
                ' this branch adds nothing to PGR1.
                oConceptos.Item("20A").Total = VAC_DIF * oTRABAJADOR.SueldoDiario
                oConceptos.Item("20A").Exento = 0
                oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento

            End If

            ' DVAC takes 20A's Cap1 on every path. After a captured Cap2 amount with Cap1 at zero,
            ' DVAC is 0.
            mCONCEPTOS.Item("DVAC").Total = oConceptos.Item("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3, no Capturado flag and no Cap1.
            ' Setting Capturado to True sends p_21_PRIMA_VACACIONAL_FIN_ to
            ' p_21_PRIMA_VACACIONAL_CAPTURADA_.
            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = oConceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function
    'Prima Vacacional
    '21
    Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A Capturado flag or a nonzero Cap3 on concept 21 selects
        ' p_21_PRIMA_VACACIONAL_CAPTURADA_; anything else selects
        ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion can mark 21 as captured
        ' with the vacation days, so it must run first.
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function
    '30
    Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Proportional year-end bonus (30). A captured Cap1 or Cap2 is an amount, not days.
        ' Non-F09 settlements accrue from 1 January of the leaving year, or from the hire date
        ' if later, less absences. F09 takes whole days from FactoresDiferentes. Up to 30
        ' minimum wages a year are exempt, and the taxed part goes to PGR2.
        Try
            With mCONCEPTOS

                'Estos valores se recuperan de captura manual
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The window starts on 1 January of the leaving year.
                        Dim mFECHA_AGUINALDO As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' If the worker was hired after 1 January of the leaving year, the window
                        ' starts on the hire date instead.
                        If mFINIQUITO.FechaIngreso >= mFECHA_AGUINALDO Then
                            mFECHA_AGUINALDO = mFINIQUITO.FechaIngreso
                        End If

                        ' Absences of types F, P, X and S inside the window reduce the day count.
                        ' The filter puts MM/dd/yyyy dates between # signs, the date literal form
                        ' DataTable.Select expects. If GetAusentismos returns Nothing, the count
                        ' stays 0.
                        Dim mAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mAusentismoCont As Integer
                        If mAusentismos IsNot Nothing Then
                            Dim mEncontrados() As DataRow
                            Dim mFiltro As String
                            mFiltro = "(fecha_ausentismo>=#" + Format(mFECHA_AGUINALDO, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mEncontrados = mAusentismos.Select(mFiltro)
                            mAusentismoCont = mEncontrados.Length
                        End If

                        ' Days are counted with both ends included, less absences. If the leaving
                        ' date is before the window start, the count is 0. Leaving on 15 March of
                        ' a non-leap year, counted from 1 January, gives 73 days; minus 3 absences
                        ' is 70, plus 1 is 71.
                        Dim dia_pend As Integer = DateDiff(DateInterval.Day, mFECHA_AGUINALDO, mFINIQUITO.FechaBaja)
                        dia_pend = dia_pend - mAusentismoCont
                        If mFINIQUITO.FechaBaja >= mFECHA_AGUINALDO Then
                            dia_pend += 1
                        Else
                            dia_pend = 0
                        End If

                        Dim Aguinaldo, TOTAGUI As Double
                        Dim fact As Integer
                        ' With PrestacionAguinaldo 15, 71 days earn 15 / 365 × 71 ≈ 2.918 days,
                        ' which go to Cap1. At daily pay 400 the total is about 1,167.12.
                        Aguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                        fact = dia_pend
                        TOTAGUI = Aguinaldo * fact * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = Aguinaldo * fact
                        .Item("30").Total = TOTAGUI
                    Else
                        Dim i, AGUI_DIF As Integer
                        ' Years of service follow the same rule as in p_20A_VacacionesProporcion:
                        ' inclusive days divided by 365 with integer division, and at least 1.
                        i = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                        i = i \ 365
                        i = Convert.ToInt32(Decimal.Truncate(i))
                        i = IIf(i <= 0, 1, i)

                        AGUI_DIF = 0


                        ' Only the first row's AGUINALDO_DIF is used. A Nothing table or a DBNull
                        ' value gives 0.
                        Dim DatosAguinaldoDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", i)
                        If DatosAguinaldoDif IsNot Nothing Then
                            Dim fila As DataRow = DatosAguinaldoDif.Rows(0)
                            AGUI_DIF = IIf(Not IsDBNull(fila("AGUINALDO_DIF")), fila("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = AGUI_DIF
                        .Item("30").Total = AGUI_DIF * mTRABAJADOR.SueldoDiario

                    End If

                End If

                ' The remaining exempt room is the GetSalarioMinimo_ value × 30, less EX30 already
                ' accumulated this year, floored at 0. With 200 and 1,000 accumulated the room is
                ' 5,000. A total of 7,000 then gives EX30 of 5,000 and adds 2,000 to PGR2.
                Dim TOPEEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                TOPEEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                TOPEEXENTO = IIf(TOPEEXENTO < 0, 0, TOPEEXENTO)

                If .Item("30").Total > TOPEEXENTO Then
                    .Item("EX30").Total = TOPEEXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = TOPEEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function


    '32...
    Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            ' Sets indemnity concept 32 without touching any exempt or taxable accumulator;
            ' c_EXENTOS_INDEMNIZACION_ sets its Exento and Gravado later. Settlements keyed F05
            ' always go to the last branch and use 32's Cap3 as the daily rate, even when 32 is
            ' captured.
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' When captured, a nonzero Cap1 is days at daily pay; otherwise Cap2, then
                    ' Cap3, is taken as an amount.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The settlement record is read in a fixed order and the first nonzero field
                    ' wins: AntiguedadMonto, IndemnizacionMeses at 30 days a month,
                    ' IndeminizacionDias, AntiguedadDias. Three months at daily pay 400 give Cap1
                    ' of 90 and a total of 36,000. When all four are zero, Cap1 and Total keep
                    ' their entry values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If


                Else
                    ' Uses the same precedence, with 32's Cap3 as the daily rate. AntiguedadMonto
                    ' is divided by Cap3 to get days, so 20,000 with Cap3 of 500 makes Cap1 40.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function

    '32A
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        ' Computes concept 32A, adds its whole total to PGR3 and marks it fully taxable;
        ' c_EXENTOS_INDEMNIZACION_ later replaces its Exento and Gravado. A captured Cap1 or Cap2
        ' is an amount. Otherwise the F03 key and a worker Antiguedad of 15 or more each run the
        ' same formula, the second overwriting the first. With neither, the total keeps its entry
        ' value and is still added to PGR3.
        Try
            With mCONCEPTOS
                Dim smd As Double
                smd = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim tDiasIndemnizacion As Double
                        tDiasIndemnizacion = mFINIQUITO.AntiguedadDias
                        tDiasIndemnizacion = tDiasIndemnizacion / 365
                        ' Years are AntiguedadDias / 365. A fraction of 0.49 or more rounds up to
                        ' the next whole year; below that the unrounded quotient is kept. 2,010
                        ' days give 5.507, rounded to 6, while 2,000 days give 5.479, kept as is.
                        If tDiasIndemnizacion - Convert.ToDouble(Decimal.Truncate(tDiasIndemnizacion)) >= 0.49 Then
                            tDiasIndemnizacion = Convert.ToDouble(Decimal.Add(Decimal.Truncate(tDiasIndemnizacion), 1))
                        Else
                            tDiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                        End If

                        ' Cap1 is those years times the worker's Antiguedad times 365, and the
                        ' total is Cap1 at daily pay.
                        mCONCEPTOS.Item("32A").Cap1 = tDiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dim tDiasIndemnizacion As Double
                        tDiasIndemnizacion = mFINIQUITO.AntiguedadDias
                        tDiasIndemnizacion = tDiasIndemnizacion / 365
                        If tDiasIndemnizacion - Convert.ToDouble(Decimal.Truncate(tDiasIndemnizacion)) >= 0.49 Then
                            tDiasIndemnizacion = Convert.ToDouble(Decimal.Add(Decimal.Truncate(tDiasIndemnizacion), 1))
                        Else
                            tDiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = tDiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If


                ' PGR3 is a running total, so this adds to whatever earlier concepts put there.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try

    End Function

    'AB032_GRATIF_RETIRO
    Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 32B has no derived amount: only a captured Cap1 or Cap2 sets it. Its whole
        ' total, whether captured or left from before, is added to PGR2 as taxable.
        Try
            With mCONCEPTOS


                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try

    End Function

    '33prima antigüedad
    Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Computes premium 33 at the daily pay, capped at twice gPARAMS02.SalarioMinimoZona; a
        ' daily pay strictly above the cap is replaced by the cap. No exempt part or PGR
        ' accumulator is set here, because c_EXENTOS_INDEMNIZACION_ splits the amount later.
        ' Without a capture, only the F03 key or a worker Antiguedad of 15 or more produce a
        ' value.
        Dim tANIOS As Double
        Dim SalarioMinimoAnual As Double
        SalarioMinimoAnual = gPARAMS02.SalarioMinimoZona
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("33").Capturado Then
                    ' A captured Cap1 is days at the capped rate, and Cap2 is an amount. With the
                    ' cap at 400 and daily pay 500, Cap1 of 12 gives 4,800.
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > SalarioMinimoAnual * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimoAnual * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        'CALCULAR AÑOS DE ANTIGUEDAD
                        Dim tAniosAntiguedad As Double
                        tAniosAntiguedad = mFINIQUITO.Antiguedad
                        ' The settlement's Antiguedad is rounded to whole years: a fraction of
                        ' 0.49 or more rounds up, and anything below truncates. 7.5 becomes 8, and
                        ' 7.48 becomes 7.
                        If tAniosAntiguedad - Convert.ToDouble(Decimal.Truncate(tAniosAntiguedad)) >= 0.49 Then
                            tAniosAntiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(tAniosAntiguedad), 1))
                        Else
                            tAniosAntiguedad = Convert.ToDouble(Decimal.Truncate(tAniosAntiguedad))
                        End If

                        ' The total is rate × PrimaAntiguedad × years, and Cap1 holds
                        ' PrimaAntiguedad. With a rate of 400, PrimaAntiguedad of 12 and 8 years,
                        ' the total is 38,400.
                        If mTRABAJADOR.SueldoDiario > SalarioMinimoAnual * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = SalarioMinimoAnual * 2 * mFINIQUITO.PrimaAntiguedad * tAniosAntiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * tAniosAntiguedad

                        End If
                    End If

                    ' Workers with an Antiguedad of 15 or more get the same result, recomputed
                    ' here whether or not the key is F03.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        'CALCULAR AÑOS DE ANTIGUEDAD
                        Dim tAniosAntiguedad As Double
                        tAniosAntiguedad = mFINIQUITO.Antiguedad
                        If tAniosAntiguedad - Convert.ToDouble(Decimal.Truncate(tAniosAntiguedad)) >= 0.49 Then
                            tAniosAntiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(tAniosAntiguedad), 1))
                        Else
                            tAniosAntiguedad = Convert.ToDouble(Decimal.Truncate(tAniosAntiguedad))
                        End If

                        If mTRABAJADOR.SueldoDiario > SalarioMinimoAnual * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = SalarioMinimoAnual * 2 * mFINIQUITO.PrimaAntiguedad * tAniosAntiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * tAniosAntiguedad
                        End If

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    '40B
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Premium 40B is set only from a captured Cap1 and is fully taxable. PGR1 receives its
        ' total even when it was not captured. p_41C_PREMIO_ASISTENCIA_CC_FIN_, which runs later,
        ' can overwrite 40B's total, and the amount added to PGR1 here stays.
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    '41A PREMIOS DE ASISTENCIA
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                ' Captured 41A takes Cap2 when it is nonzero, else Cap1, as an amount, and copies
                ' it to 53E. The total is fully taxable and is added to PGR1 either way.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    '41C

    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    ' Captured 41C is Cap1 days at daily pay, and the same amount is written to
                    ' 40B as fully taxable. 41C's total goes to PGR1, but the copy in 40B is not
                    ' added again here.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR1.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets payout 44 as entirely exempt. When captured it is the first nonzero of Cap1, Cap2 and
    ''' Cap3. Otherwise it is the saldo 54 balance plus this run's concept 42, which
    ''' p_42_FondoAhorro sets earlier in ProcesarCalculoFiniquito. EX44 is assigned here, and
    ''' p_44A_LiquidacionFondoAhorroEmpresa, called next, adds to it.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a saldo 54 entry, the total and the exempt amount keep their entry
                    ' values before 42 is added.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of p_44_LiquidacionFondoAhorroTrabajador for concept 44A, fed by saldo 54A and
    ''' 42. The captured branch assigns EX44 outright, while the derived branch adds to it, so EX44
    ''' depends on 44 having run first.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' With saldo 54 at 5,000, saldo 54A at 5,000 and 42 at 300, concepts 44 and
                    ' 44A are 5,300 each, and EX44 ends at 10,600 on the non-captured path.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    '45 vales de despensa

    Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes voucher concept 45 and its exempt part. The day base is DNOM when it is
        ' nonzero, else DVIG, plus SEPD and DPEND. The monthly limit is
        ' gPARAMS02.SalarioMinimoZona per day of that base. Exempt and taxable parts go to EX49,
        ' EXEN and PGR1 only when the amount is nonzero and 45's Cap2 is zero.
        Try
            Dim DIAS, TotalExento, ValeMinimoMensual As Double
            Dim SemanasMes As Integer
            Dim ValeMinimoDiario, ValeDespensa, Porcentaje, ValeDespensaTemp, CompExento As Double
            Dim DiasPerMantener As Double
            'TOTAL DE DIAS DEL MES
            DIAS = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            DIAS = DIAS + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

            'SEGUN EL CONCEPTO
            If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                ' DVIG alone gives its own value, DNOM is used whenever it is nonzero, and both at
                ' zero leave SemanasMes at 0. CInt rounds halves to even, so 14.5 becomes 14.
                SemanasMes = CInt(mCONCEPTOS.Item("DVIG").Total)
            ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                SemanasMes = CInt(mCONCEPTOS.Item("DNOM").Total)
            ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                SemanasMes = CInt(mCONCEPTOS.Item("DNOM").Total)
            End If

            SemanasMes = CInt(SemanasMes + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)

            ValeMinimoDiario = gPARAMS02.SalarioMinimoZona
            ValeMinimoMensual = ValeMinimoDiario * 30
            ' Multiplying by 30 and dividing by 30 leaves SalarioMinimoZona × SemanasMes, so 200 ×
            ' 15 gives 3,000.
            ValeMinimoMensual = ValeMinimoMensual / 30 * SemanasMes

            ValeDespensa = 0
            mCONCEPTOS.Item("45").Total = ValeDespensa

            If mCONCEPTOS.Item("45").Capturado Then
                ' A captured Cap1 is used as the amount unchanged.
                ValeDespensa = mCONCEPTOS.Item("45").Cap1
            Else
                ' Workers whose TipoTrabajador starts with S use ValesDespensaSp, and all others
                ' use ValesDespensaCp. Daily pay 400, 15 days and 0.10 give 600.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porcentaje = gPARAMS02.ValesDespensaSp
                Else
                    Porcentaje = gPARAMS02.ValesDespensaCp
                End If

                ValeDespensa = mTRABAJADOR.SueldoDiario * SemanasMes * Porcentaje

            End If

            mCONCEPTOS.Item("45").Total = ValeDespensa
            If ValeDespensa <> 0 And mCONCEPTOS.Item("45").Cap2 = 0 Then
                If ValeMinimoMensual > 0 Then
                    ' If the amount plus this month's accumulated 45 exceeds the limit,
                    ' ValeDespensa is cut to the limit. A limit of zero skips this step.
                    If ValeDespensa + mANUALES.Item("45").AcumuladoMensual > ValeMinimoMensual Then
                        ValeDespensa = ValeMinimoMensual
                    End If
                End If

                ' Rounds ValeDespensa to a whole number. A fraction above 0.5 rounds up, while
                ' exactly 0.5 or less rounds down, so 600.5 becomes 600 and 600.51 becomes 601.
                If ValeDespensa - CType(Decimal.Truncate(ValeDespensa), Double) > 0.5 Then
                    ValeDespensa = Convert.ToDouble(Decimal.Add(Decimal.Truncate(ValeDespensa), 1))
                Else
                    ValeDespensa = Convert.ToDouble(Decimal.Truncate(ValeDespensa))
                End If

                ' The exempt part is 45's total when that total plus the month's accumulated
                ' vouchers stays within the limit; otherwise it is what the limit leaves after
                ' the accumulated vouchers, never below zero. Example:
                ' limit 1,500, accumulated 500 and total 600 give 1,100, so all 600 are
                ' exempt.
                CompExento = IIf(mCONCEPTOS.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= ValeMinimoMensual, mCONCEPTOS.Item("45").Total, Math.Max(0, ValeMinimoMensual - mANUALES.Item("45").AcumuladoMensual))

                mCONCEPTOS.Item("EX49").Total = CompExento
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                ' The taxable part, 45's total less EX49, is added to PGR1, and EX49 is added to
                ' EXEN.
                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                mCONCEPTOS.Item("49").Exento = CompExento
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    '45A
    Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes complement 45A, which is fully taxable. The day count is DVIG + DVAC + SEPD +
        ' DPEND − DAUS + DIASO from this run. A captured Cap2 is an amount used as is. Otherwise
        ' Cap1 is a monthly amount prorated over 30 days and capped at the GetSalarioMinimo_ value
        ' × 30, rounded to whole units. When not captured, 45A stays at 0.
        Try
            Dim DIAS, SEPD, DVAC, DAUS, DIASO, DifSMD, DifDIAS, AusentismoMensual1, SMD, TOTALDIASCALCULO, TOPE As Double
            Dim DiasMes As Integer

            With mCONCEPTOS
                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                With mPERIODO
                    DiasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With

                DIAS = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                DIAS = DIAS - mCONCEPTOS.Item("DAUS").Total
                DIAS = DIAS + mCONCEPTOS.Item("DIASO").Total

                DifDIAS = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                DifDIAS = DifDIAS - mANUALES.Item("DAUS").AcumuladoMensual
                DifDIAS = DifDIAS + mANUALES.Item("DIASO").AcumuladoMensual

                AusentismoMensual1 = DIAS + DifDIAS

                SMD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                TOPE = SMD * 30


                TOPE = Math.Round(TOPE, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 of 3,000 over 15 days gives 1,500. With a value of 200 the cap is
                        ' 6,000, so the 1,500 stands.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS

                        If .Item("45A").Total > TOPE Then
                            .Item("45A").Total = TOPE
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total

                .Item("45A").Exento = 0

                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    'LI19 liquidacion, caja ahorro(trabajador)
    Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Y is the first nonzero of Cap1, Cap2 and Cap3 when captured, or else the saldo
        ' 64 balance. Without that saldo the total keeps its entry value. No exempt or taxable
        ' split is set.
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function
    'LI20 liquidacion, caja ahorro(Intereses)
    Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Z changes only when captured; otherwise its total keeps whatever it held.
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function
    'para activar el cambio de operaciones en FINIQUITO
    '51AAAA

    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Computes ISPT on a monthly basis. This run's PGR1 plus the PGR1 already accumulated this
        ' month is looked up in the CLS_TABLAS_IMPUESTOS tables. The tax from table 113 and the
        ' credit from table 115 each have this month's accumulated amounts taken off. The
        ' difference lands in 51 when positive, or in 51A, prorated by days, when not. Captured
        ' PGR1, IMP1, CRED, 51 or 51A override the matching steps.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oTablaISPT113 As CLS_TABLAS_IMPUESTOS
            Dim oTablaISPT114 As CLS_TABLAS_IMPUESTOS
            Dim oTablaISPT115 As CLS_TABLAS_IMPUESTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dblBase, dblISPT, dblImpDetermTemp, dblSubsidio, dblBaseImp, dblLimiteInf, dblCuotaFija, dblPorcExced, dblDiasPendientes As Double
            Dim intNumSecRest As Integer

            intNumSecRest = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            ' dblDiasPendientes = DVIG + DVAC + SEPD + DPEND is the day count used below to
            ' prorate a credit balance.
            dblDiasPendientes = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total
            If intNumSecRest <= 0 Then
                intNumSecRest = 1
            End If

            ' A captured PGR1 replaces the base outright and is not combined with the month's
            ' accumulated PGR1.
            If oConceptos.Item("PGR1").Capturado Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                dblBaseImp = oConceptos.Item("PGR1").Total
            Else
                dblBaseImp = oConceptos.Item("PGR1").Total + oAnuales.Item("PGR1").AcumuladoMensual
            End If

            'buscamos las tablas
            oTablaISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblBaseImp)
            oTablaISPT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblBaseImp)
            oTablaISPT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblBaseImp)

            If oConceptos.Item("IMP1").Capturado Then
                oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
            Else
                dblLimiteInf = oTablaISPT113.LimiteInferior
                dblCuotaFija = oTablaISPT113.CuotaFija
                dblPorcExced = oTablaISPT113.Excedente / 100
                ' Tax on the base is (base − LimiteInferior) × Excedente / 100 + CuotaFija. A base
                ' of 10,000 with a limit of 8,000, a rate of 20 and a fixed 600 gives 400 + 600 =
                ' 1,000. With 300 already accumulated this month, IMP1 is 700.
                dblISPT = ((dblBaseImp - dblLimiteInf) * dblPorcExced) + dblCuotaFija
                oConceptos.Item("IMP1").Total = dblISPT - oAnuales.Item("IMP1").AcumuladoMensual
            End If

            If oConceptos.Item("CRED").Capturado Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
            Else
                ' The credit is table 115's CuotaFija for the same base, less CRED accumulated
                ' this month.
                dblSubsidio = oTablaISPT115.CuotaFija
                oConceptos.Item("CRED").Total = dblSubsidio - oAnuales.Item("CRED").AcumuladoMensual
            End If

            dblImpDetermTemp = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total

            ' A positive IMP1 − CRED goes to 51 and clears 51A. Otherwise 51 is 0 and the negative
            ' balance is scaled to the pending days. IMP1 of 100 and CRED of 300 give −200, and
            ' with 15 days 51A is −200 / 30 × 15 = −100.
            If dblImpDetermTemp > 0 Then
                oConceptos.Item("51").Total = dblImpDetermTemp
                oConceptos.Item("51A").Total = 0
            Else
                oConceptos.Item("51").Total = 0
                dblImpDetermTemp = (dblImpDetermTemp / 30) * dblDiasPendientes
                oConceptos.Item("51A").Total = dblImpDetermTemp
            End If

            ' Captured 51 and 51A are checked last so they override the computed split. If both
            ' are captured, 51A wins and 51 ends at 0.
            If oConceptos.Item("51").Capturado Then
                oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                oConceptos.Item("51A").Total = 0
            End If

            If oConceptos.Item("51A").Capturado Then
                oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                oConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    'Vales de despensa deducibles
    '53
    Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 53 mirrors 45's total, never below 0, unless it is captured, so
        ' p_45_ValesDespensa_FIN must run first.
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    'Devolución de ahorro(trabajador) Sin contar infonacot
    Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim sobregiro As Double
            ' Without a capture, 54B is saldo 54 plus saldo 54A plus twice this run's 42, less 54B
            ' accumulated this year. 5,000 + 5,000 + 2 × 300 − 200 gives 10,400. Without a saldo
            ' 54 entry the total keeps its entry value.
            sobregiro = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - sobregiro
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    '58CUOTA_SINDICAL
    Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIAS, SMD As Double
            With mCONCEPTOS
                SMD = gPARAMS02.SalarioMinimoZona
                ' Concept 58 is reset first, so with no capture and DVIG at 0 it stays 0.
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    ' The fixed gPARAMS02.CuotaSindicalMonto applies to category S workers of
                    ' companies outside the listed keys, when that amount is nonzero. It also
                    ' applies, separately and regardless of category, to any company 005 worker
                    ' outside branch 005.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S" And (gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009"))) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Other category S workers pay 3% of daily pay per day of DVIG + DPEND −
                        ' DAUS, so 400 × 0.03 × 14 gives 168. Workers of any other category pay
                        ' nothing here.
                        DIAS = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * DIAS
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    'SEGURO DE VIDA CROC
    '58A
    Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                ' Applies to companies 009 and 012, category S and at least one DNOM day. For
                ' them, 58A tops the month up to 69, so with 40 already accumulated the total is
                ' 29. At 69 or more the total is left as it was.
                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    'OTROS DESCUENTOS 
    '58B
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                ' Uses the same top-up rule as d_58A_SEGURO_VIDA_CROC_FIN_, with a monthly amount
                ' of 5.
                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                    If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                        If mCONCEPTOS.Item("58B").Capturado Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    '66
    Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 66 applies only while 56 has a nonzero total; otherwise it is 0. Without
                ' a capture it tops the bimonthly accumulation up to
                ' gPARAMS02.PolizaSeguroInfonavit, so 15 with 10 accumulated gives 5.
                ' ProcesarCalculoFiniquito calls this only when DVIG is positive.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' When captured with all three fields at zero, this fallback makes the
                            ' total 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 99 changes only when captured; otherwise it keeps the value it holds on entry.
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                If .Item("99").Capturado Then .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    'DIAS INCAPACIDAD ENFERMEDAD GENERAL
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mAusentismos As DataTable
                Dim mIncapacidades() As DataRow
                Dim mSql As String
                Dim mFechaInicial, mFechaFinal As Date
                Dim mContador, mDiasPeriodo, mDiasFalta As Integer
                mContador = 0
                mDiasPeriodo = 0
                mDiasFalta = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    'OBTENER LAS FECHAS
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                    mAusentismos = mTRABAJADOR.GetAusentismos
                    If Not mAusentismos Is Nothing Then

                        ' Dates go into the filter as MM/dd/yyyy between # signs, the literal form
                        ' DataTable.Select reads whatever the machine's culture.
                        mSql = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                        mIncapacidades = mAusentismos.Select(mSql)

                        mContador = mIncapacidades.Length
                    End If
                    .Item("DINCAP").Total = mContador

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    'DiasFaltaInJustificada
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the DIASF days from the global gdtFALTAS table, or takes a captured Cap1. Without
        ' a capture, nothing is computed unless gPARAMS02.PagoVigencia is NO; in that case DIASF
        ' keeps its entry value.
        Try
            With mCONCEPTOS
                Dim mxTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mIncapacidades() As DataRow
                Dim mSql As String
                Dim mFechaInicial, mFechaFinal As Date
                Dim mContador As Integer
                mContador = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    'EN LOS FINIQUITOS SIEMPRE SE CALCULAN LAS F. DEL PERIODO GUARDADO(LA FECHA ACTUAL) 
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'OBTENER LAS FECHAS
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            ' A TipoCorteAusentismo of A selects the cut window and anything else
                            ' the period window. A FechaUltimoMov inside the window moves its
                            ' start to that date.
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If


                        If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov


                        ' The filter matches every gdtFALTAS row whose cve146 equals the worker
                        ' key. Single quotes in the key are doubled so the filter expression stays
                        ' valid.
                        mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"

                        mIncapacidades = gdtFALTAS.Select(mSql)

                        mContador = mIncapacidades.Length
                        ' Payroll type 1 caps the count at 6, so 8 rows give 6. The count is
                        ' written to both Cap1 and Total.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mContador > 6 Then
                            mContador = 6
                        End If
                        .Item("DIASF").Cap1 = mContador

                        .Item("DIASF").Total = mContador
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    '01
    Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDiasTrabajados As Integer = 0
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            With mCONCEPTOS
                ' A nonzero Cap1 counts as a capture even without the flag. Otherwise the days are
                ' the worker's DiasTrabajados less DVAC. The exception is PagoConfianza at month
                ' end for workers not of type SA: with a period of 15 days or more and more than
                ' 15 days worked, the count is capped at 15 less DVAC. 16 days worked with 3 of
                ' vacation give 12.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If Not (mTRABAJADOR1.TipoTrabajador.Trim = "SA") Then
                            If mPERIODO1.IsMesFin = True Then
                                If mPERIODO1.Dias >= 15 And mTRABAJADOR1.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                    End If
                End If
                ' Negative results are floored at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR1.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    '04A
    Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim DIAS As Integer
                        Dim mAUS As DataTable
                        Dim mFINDIAS() As DataRow
                        Dim mFECHA_INICIAL, mFECHA_FINAL As Date
                        Dim mSql As String
                        Dim mMES, mANO As Integer

                        'OBTENER LAS FECHAS DE BUSQUEDA AUSENTISMOS
                        mMES = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1

                        mANO = CInt(mPERIODO.FechaCorteFinal.Year.ToString)

                        If mMES <= 0 Then
                            mMES = 12
                            mANO = mANO - 1
                        End If
                        mFECHA_INICIAL = CDate("23/" & mMES & "/" & mANO)
                        mFECHA_FINAL = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                        ' Counts absences of types F, I, O, P, R, S and PE dated inside the
                        ' period's cut window. DIAS stays 0 when GetAusentismos returns Nothing.
                        mSql = "(fecha_ausentismo>=#" + Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        mAUS = mTRABAJADOR.GetAusentismos
                        If Not mAUS Is Nothing Then
                            mFINDIAS = mAUS.Select(mSql)
                            DIAS = mFINDIAS.Length
                        End If

                        With mCONCEPTOS
                            .Item("DAUS").Total = 0
                            .Item("DAUS").Total = DIAS
                            ' DAUS is subtracted from DVIG here and floored at 0, so DVIG must
                            ' already be set and this must run only once. 20 DVIG days with 3
                            ' absences leave 17.
                            .Item("DVIG").Total -= .Item("DAUS").Total
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds net pay TOTA = PERC − DEDU to whole units and moves the residue into REDO. REDO is
    ''' added to DEDU so that PERC − DEDU equals the rounded TOTA.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim tTmp As Double
                Dim tDecimales As Double

                ' Math.Round rounds halves to even. PERC of 1,000 and DEDU of 234.40 give 765.60,
                ' rounded to 766. The residue of −0.40 goes to REDO, and DEDU becomes 234.00.
                tTmp = Math.Round(.Item("TOTA").Total, 0)
                tDecimales = .Item("TOTA").Total - tTmp
                tDecimales = Math.Round(tDecimales, 2)
                .Item("REDO").Total = tDecimales
                .Item("TOTA").Total = tTmp
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits indemnity concepts 32, 32A and 33 into exempt and taxable parts under one combined
    ''' limit: gPARAMS02.SalarioMinimoDf × 90 per rounded year of Antiguedad. The limit is used up
    ''' in order: 32, then 32A, then 33. This overwrites the Exento and Gravado that
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_ set, but leaves PGR3 as that method built it.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim GravNorm, GravIndem As Double
        Dim TmpIndenm, AntTrab As Integer
        Dim SMD, Porc As Double
        Dim PercPeriodo As Double
        Dim HayPercPeriodo As Double
        Dim ExWIND, ExPA, ExPAA As Double
        Dim PercPeriodoPA As Double
        Dim PercPeriodoPAA As Double

        Try

            ' Antiguedad is rounded half to even, so 4.5 years count as 4 and 5.5 as 6.
            AntTrab = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            SMD = gPARAMS02.SalarioMinimoDf
            Porc = 90
            GravIndem = SMD * Porc * AntTrab

            HayPercPeriodo = (mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total)

            ' PercPeriodoPAA holds 32, PercPeriodoPA holds 32A and PercPeriodo holds 33. ExWIND,
            ' ExPA and ExPAA are their exempt parts, in the same order.
            PercPeriodoPAA = mCONCEPTOS.Item("32").Total
            PercPeriodoPA = mCONCEPTOS.Item("32A").Total
            PercPeriodo = mCONCEPTOS.Item("33").Total

            '32
            ExWIND = 0
            '32A
            ExPA = 0
            '33
            ExPAA = 0

            If HayPercPeriodo > 0 Then

                ' If the three fit within the limit, all are exempt; otherwise each takes what is
                ' left. A limit of 100 × 90 × 5 = 45,000, with 32 at 30,000, 32A at 20,000 and 33
                ' at 5,000, gives 30,000, 15,000 and 0 exempt.
                If HayPercPeriodo <= GravIndem Then
                    ExWIND = PercPeriodoPAA
                    ExPA = PercPeriodoPA
                    ExPAA = PercPeriodo
                ElseIf PercPeriodoPAA >= GravIndem Then
                    ' Concept 32 alone reaches the limit, so 32A and 33 stay fully taxable.
                    ExWIND = GravIndem
                Else
                    ExWIND = PercPeriodoPAA
                    If PercPeriodoPA >= GravIndem - ExWIND Then
                        ExPA = GravIndem - ExWIND
                    Else
                        ExPA = PercPeriodoPA
                        If PercPeriodo >= GravIndem - ExWIND - ExPA Then
                            ExPAA = GravIndem - ExWIND - ExPA
                        Else
                            ExPAA = PercPeriodo
                        End If
                    End If
                End If

            Else
                ExWIND = 0
                ExPA = 0
                ExPAA = 0
            End If

            '32
            mCONCEPTOS.Item("EX32").Total = ExWIND
            '32A
            mCONCEPTOS.Item("EX32A").Total = ExPA
            '33
            mCONCEPTOS.Item("EX33").Total = ExPAA

            '32
            mCONCEPTOS.Item("32").Exento = ExWIND
            '32A
            mCONCEPTOS.Item("32A").Exento = ExPA
            '33
            mCONCEPTOS.Item("33").Exento = ExPAA


            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Runs every concept of a settlement in a fixed order over the same collections. Day counters
    ''' come first, then perceptions, fnAplicaPercepciones, the PERC, EXEN and PGR1 aggregates,
    ''' fnAplicaSaldoSyDeducciones, ISPT, the other deductions, provisions, and a second PERC pass
    ''' with DEDU. Later steps read totals written by earlier ones: 20A before 21, 42 before 44 and
    ''' 44A, 45 before 53, and 32 to 33 before c_EXENTOS_INDEMNIZACION_. Moving a call therefore
    ''' changes results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        '100%FINIQUITO

        Try
            ' The day counters run first because the shown perception and deduction methods read
            ' DVIG, DVAC, DAUS and similar totals.
            With Me
                'DURACION DEL NO.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                End If

                'CALCULAR FALTAS
                '******************************************************
                '****************************************************
                '01
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '02A
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02B
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02C
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02D
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02E
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02F
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02G
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02H
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02I
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '03
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '04
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '05
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '06
                'CALCULAR 6-RembolsoInfonavit 
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '07
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '08
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '08A
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '10
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                '10C
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                '12
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '12A
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '13
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '14
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '15
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '16
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '16A
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '16B
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '17B
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '19
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion sits between 20 and 21 because it seeds 21's Cap1 and
                ' Capturado, which p_21_PRIMA_VACACIONAL_FIN_ reads to choose its path.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '21
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '21A
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '22
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '23
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '24
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '25
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '27
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '27B
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '27D
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '27E
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '28
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '29
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '29B
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '29
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '30
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                '31A
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '32
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '32A
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                '32B
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '33
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                'CALCULOS: 40
                '40X
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The indemnity exemption split runs right after 32, 32A and 33 are all set.
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '40B
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '41
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'CALCULOS: 41
                '41A
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '41B
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '41C
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '41D
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '41E
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '42
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                '43
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '44
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '44A
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '45
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '45A
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '46
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PRESTAMOS TOMAR EN CUENTA EN FINIQUITOS 
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                '-----------------------------------------------------
                '-----------------------------------------------------
                '50
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '56B
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '******************************************************
                '****************************************************
                'CREAR_PERCEPCIONES
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                '101
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '102
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '102A
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '107
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CREAR_DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                '51
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' An ISPTProyectaPeriodo of 1 or 3 uses d_51_ISPT_ProyectaSUBSMen_FIN, 2 uses
                    ' d_51_ISPT_Proyecta, and any other value computes no 51 here.
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select


                '51X
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '51XX
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '51C
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '52
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '53
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '54
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                '55
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '56
                If mCONCEPTOS.Item("DVIG").Total > 0 Then .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '56A
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '58
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '58A
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '58B
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '59
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '61
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '66
                If mCONCEPTOS.Item("DVIG").Total > 0 Then .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '99
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '******************************************************
                '****************************************************
                'PROVISIONES
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '******************************************************
                '****************************************************
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC runs a second time after deductions and provisions, alongside DEDU, so the
                ' final totals include everything written above.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CIERRE NOMINAS ELECTRONICAS
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CIERRE NOMINAS ELECTRONICAS

            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)

        End Try
    End Sub


End Class
