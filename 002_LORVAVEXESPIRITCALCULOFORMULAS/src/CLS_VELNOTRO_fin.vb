' Computes an employee's settlement by filling one shared concept collection, mCONCEPTOS, whose
' entries are looked up by short keys. ProcesarCalculoFiniquito drives the whole run in a fixed
' order. First it derives day counts such as DIASF, DINCAP, DAUS, DVAC, DVIG and DNOM. Then it
' runs the earnings routines, applies balances, and totals earnings, exempt and taxable parts.
' Last it computes tax, deductions, provisions and the rounded net. The routines pass data only
' through the collection: later steps read the day totals and the running PGR1, PGR2, PGR3 and
' EXEN accumulators that earlier steps fill, so changing the call order changes the results.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_VELNOTRO_fin
    Inherits CLS_VELNOTRO
    ''' <summary>
    ''' Settlement routines layered on CLS_VELNOTRO. Every routine reads and writes concepts of
    ''' mCONCEPTOS by key. A concept marked Capturado, or with Cap1 to Cap3 set, usually takes
    ''' its amount from those fields instead of the formula. Each routine traps its own
    ''' exceptions and only shows a message box, leaving its concepts as they were at the point
    ''' of failure.
    ''' </summary>
    Dim OPERACION As String


#Region "Calculo Finiquitos"

    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 and their exempt mirrors EX10, EX17 and EX18. It only
    ''' acts on concepts marked Capturado. It adds each taxable share to PGR1 and the exempt shares
    ''' to EXEN.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lngFactor As Integer
                Dim dblSalarioMinimo As Double
                Dim dblDiasBimestre As Integer
                Dim dblSalarioBimestral As Double
                Dim TRABAJADOR As CLS_TRABAJADOR
                Dim PERIODO As CLS_PERIODO

                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' Totals for 10, 11 and EX10 are zeroed so that a repeated run starts clean. EX17
                ' and EX18 are not reset, so when 17 or 18 is not captured they keep their earlier
                ' values, and those values still reach EXEN at the end.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0


                ' The factor is 1 when fewer than 9 hours sit in concept 10's Cap1 and 2
                ' otherwise. It doubles the exempt ceiling shared by 10, 17 and 18. Example: Cap1
                ' = 4 gives 1 and Cap1 = 12 gives 2. It is evaluated even when 10 is not captured,
                ' because 17 and 18 also use it.
                lngFactor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The shared exempt ceiling is the value from GetSalarioMinimo_ times 5 times
                    ' the factor. With 200 and factor 1 it is 1000; with factor 2 it is 2000.
                    dblSalarioBimestral = dblSalarioMinimo * 5 * lngFactor

                    If .Item("10").Cap1 <> 0 Then
                        ' Captured hours are paid at twice an hourly rate of SueldoDiario / 8.
                        ' Example: SueldoDiario 400 and Cap1 4 give 400 / 8 * 2 * 4 = 400. When
                        ' Cap1 is zero, the amount typed in Cap2 becomes the total without any
                        ' rate.
                        .Item("10").Total = (TRABAJADOR.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' A worker whose SueldoDiario is at or below the value from GetSalarioMinimo_
                    ' gets the whole amount exempt, and nothing is added to PGR1. Everyone else
                    ' goes through the half-exempt rule below.
                    If TRABAJADOR.SueldoDiario <= dblSalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the total is exempt while that half fits under the ceiling; the
                        ' other half goes to PGR1. Example: total 400 with ceiling 1000 gives 200
                        ' exempt and 200 to PGR1. Total 3000 gives a half of 1500, which is over
                        ' 1000, so 1000 is exempt and 2000 goes to PGR1.
                        If .Item("10").Total / 2 <= dblSalarioBimestral Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += ((.Item("10").Total / 2))
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dblSalarioBimestral
                            .Item("PGR1").Total += ((.Item("10").Total - dblSalarioBimestral))
                            .Item("10").Exento = dblSalarioBimestral
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If
                End If

                ' Concept 11 pays at triple the hourly rate and has no exemption, so its whole
                ' total is added to PGR1. Example: SueldoDiario 400 and Cap1 2 give 400 / 8 * 3 *
                ' 2 = 300. Unlike 10, Cap2 is not used as a direct amount here.
                If .Item("11").Capturado Then

                    .Item("11").Total = (TRABAJADOR.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += ((.Item("11").Total))
                    .Item("11").Exento = 0.0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If


                ' Concept 17 multiplies Cap1 by twice the full SueldoDiario rather than an hourly
                ' rate; Cap2 is the fallback amount. Its exemption draws on the same ceiling,
                ' reduced by what EX10 has already used.
                If .Item("17").Capturado Then
                    dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    dblSalarioBimestral = dblSalarioMinimo * 5 * lngFactor
                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If TRABAJADOR.SueldoDiario <= dblSalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' The room left for 17 is the ceiling minus EX10. Example: ceiling 1000,
                        ' EX10 300 and a 17 total of 1600: 800 + 300 is over 1000, so EX17 = 700
                        ' and 1600 − 700 = 900 goes to PGR1. If the half fits, half is exempt as
                        ' for concept 10.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= dblSalarioBimestral Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += ((.Item("17").Total / 2))
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = dblSalarioBimestral - .Item("EX10").Total
                            .Item("PGR1").Total += ((.Item("17").Total - .Item("EX17").Total))
                            .Item("17").Exento = dblSalarioBimestral - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                ' Concept 18 repeats the rule of concept 17. Its room is the ceiling minus both
                ' EX10 and EX17, so the exempt amounts of 10, 17 and 18 together stay within one
                ' ceiling.
                If .Item("18").Capturado Then
                    dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    dblSalarioBimestral = dblSalarioMinimo * 5 * lngFactor
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If TRABAJADOR.SueldoDiario <= dblSalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= dblSalarioBimestral Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += ((.Item("18").Total / 2))
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = dblSalarioBimestral - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += ((.Item("18").Total - .Item("EX18").Total))
                            .Item("18").Exento = dblSalarioBimestral - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' EX10, EX17 and EX18 are added onto EXEN, which other routines also accumulate
                ' into. Running this routine twice on the same collection adds them twice.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the Sunday premium, concept 19, and its exempt part EX19. Cap3 takes priority over
    ''' Cap2, which takes priority over Cap1. In each path the exempt ceiling is the value from
    ''' GetSalarioMinimo_ times the same Cap value that was used as the multiplier.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dblSalarioBimestral As Double
        Dim DiasAusentimos As Double
        Dim dblSalarioMinimo As Double
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            With mCONCEPTOS
                DiasAusentimos = .Item("DVIG").Total - .Item("DAUS").Total

                ' Concept 19 is worked out only when some Cap field is non-zero or the concept is
                ' captured. Otherwise 19 is left untouched, and only whatever EX19 already holds
                ' is added to EXEN at the end.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                    ' Cap3 is taken as the amount itself, but the ceiling still multiplies by
                    ' Cap2. With Cap2 at zero the ceiling is zero, so the whole Cap3 amount
                    ' becomes taxable and goes to PGR1.
                    If (.Item("19").Cap3 <> 0) Then
                        .Item("19").Total = .Item("19").Cap3
                        dblSalarioBimestral = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                        ' Example: Cap3 500, minimum 200 and Cap2 2 give a ceiling of 400. Since
                        ' 500 is over 400, EX19 = 400 and 100 is added to PGR1. With Cap3 300
                        ' everything would be exempt.
                        If .Item("19").Total > dblSalarioBimestral * .Item("19").Cap2 Then
                            .Item("EX19").Total = dblSalarioBimestral * .Item("19").Cap2
                            .Item("PGR1").Total += ((.Item("19").Total - dblSalarioBimestral * .Item("19").Cap2))
                            .Item("19").Exento = dblSalarioBimestral * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    Else
                        If Not (.Item("19").Cap2 = 0) Then
                            ' The amount is Cap2 × SueldoDiario × gPARAMS02.PrimaDominical.
                            ' Example: Cap2 2, SueldoDiario 400 and a parameter of 0.25 give 200.
                            ' That is under a ceiling of 2 × 200 = 400, so all 200 is exempt and
                            ' PGR1 is unchanged.
                            .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            dblSalarioBimestral = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                            If .Item("19").Total > dblSalarioBimestral * .Item("19").Cap2 Then
                                .Item("EX19").Total = dblSalarioBimestral * .Item("19").Cap2
                                .Item("PGR1").Total += ((.Item("19").Total - dblSalarioBimestral * .Item("19").Cap2))
                                .Item("19").Exento = dblSalarioBimestral * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        Else
                            ' Only the Cap1 path checks the exclusion lists and the rest days. A
                            ' premium entered through Cap2 or Cap3 is paid whatever the worker's
                            ' type, department, position or rest day.
                            If .Item("19").Cap1 <> 0 Then
                                ' InStr returns the match position, so any non-zero result is
                                ' a hit and no premium is paid. Each list, wrapped in commas, is searched
                                ' for ",key,", so only a whole item matches. Leaving here
                                ' also skips adding EX19 to EXEN below.
                                If TRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                                If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                                ' A worker whose trimmed Descanso1 or Descanso2 equals "DOMINGO"
                                ' gets no premium. Exit Function also skips the EXEN update.
                                If (TRABAJADOR.Descanso1.Trim = "DOMINGO") Or (TRABAJADOR.Descanso2.Trim = "DOMINGO") Then Exit Function

                                ' Same formula and ceiling as the Cap2 branch, with Cap1 as the
                                ' multiplier.
                                .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                dblSalarioBimestral = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                                If .Item("19").Total > dblSalarioBimestral * .Item("19").Cap1 Then
                                    .Item("EX19").Total = dblSalarioBimestral * .Item("19").Cap1
                                    .Item("PGR1").Total += ((.Item("19").Total - dblSalarioBimestral * .Item("19").Cap1))
                                    .Item("19").Exento = dblSalarioBimestral * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End If
                ' EXEN gains EX19 even when this call set nothing, so a value left in EX19 from
                ' before is counted again.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A. It then fills DVAC with the vacation days
    ''' and may preset concept 21 for p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dblVacacionesProporcionales As Double
                Dim dblPrimaDiasProporcional As Double
                Dim dblTotalVacacionesProporcional As Double
                Dim dblTotalPrimaVacacionesProporcional As Double
                Dim lngDias As Integer
                Dim lngDiasInhabiles As Integer
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim dblDiasVacacionales As Double
                Dim ColFactores As DataTable
                Dim rowFactor As DataRow

                TRABAJADOR = mTRABAJADOR

                ' A captured 20A pays Cap1 days at SueldoDiario, or the Cap2 amount when Cap1 is
                ' zero. The result is fully taxable and added to PGR1.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total += (.Item("20A").Total)

                    .Item("20A").Exento = 0.0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Any key other than "F09" accrues days since the last anniversary. "F09"
                    ' takes the days from a factor table instead. The two branches cover every key
                    ' between them.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim AumentoDiasVacaciones As Double
                        Dim dblDiasAguinaldo As Double
                        Dim dblDiasProporcionales As Double
                        Dim dblVacacionesPendientes As Double
                        Dim fecha_vacaciones_adq As Date


                        AumentoDiasVacaciones = 0.0

                        ''FECHA DEL ULTIMO ANIVERSARIO

                        fecha_vacaciones_adq = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        ' fnUltimoAniversario's date is moved back one year when the leave date
                        ' falls before it. Days are then counted inclusively from that date to
                        ' FechaBaja.
                        If mFINIQUITO.FechaBaja < fecha_vacaciones_adq Then
                            fecha_vacaciones_adq = DateAdd(DateInterval.Year, -1, fecha_vacaciones_adq)
                        End If

                        ''DIAS PROPORCIONALES A LA FECHA DE BAJA
                        lngDias = DateDiff(DateInterval.Day, fecha_vacaciones_adq, mFINIQUITO.FechaBaja) + 1


                        '''OBTENEMOS LOS DIAS DE VACACIONES QUE CORRESPONDEN PROPORCIONALMENTE
                        ''DE ESTE PERIODO 
                        dblDiasVacacionales = TRABAJADOR.PrestacionVacaciones / 365
                        ' The accrued days are PrestacionVacaciones / 365 for each counted day;
                        ' AumentoDiasVacaciones is always zero here. Example: PrestacionVacaciones
                        ' 12 and 146 counted days give 12 / 365 × 146 = 4.8 days. With
                        ' SueldoDiario 400 that is 1920.
                        dblVacacionesProporcionales = AumentoDiasVacaciones
                        dblVacacionesProporcionales += dblDiasVacacionales * lngDias
                        dblTotalVacacionesProporcional = dblVacacionesProporcionales * TRABAJADOR.SueldoDiario

                        'OBTENEMOS LA PRIMA VACACIONAL 
                        dblPrimaDiasProporcional = (dblTotalVacacionesProporcional + .Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional days. Further down they become DVAC's total
                        ' and, when concept 21 is blank, 21's Cap1.
                        .Item("20A").Cap1 = dblVacacionesProporcionales
                        .Item("20A").Total = dblTotalVacacionesProporcional
                        ' The whole amount is taxable, so it all goes to PGR1.
                        .Item("PGR1").Total += (dblTotalVacacionesProporcional)

                        .Item("20A").Exento = 0.0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ''Vacaciones proporcionales
                        mCONCEPTOS("21").Cap1 = 0.0
                        ' Concept 21 is cleared here so the block at the end of this routine
                        ' refills it from 20A's days. A non-zero Cap3 on 21 still blocks that
                        ' refill.
                        mCONCEPTOS("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                        ' The day count from FechaIngreso to FechaBaja, both inclusive, becomes
                        ' whole years that select the factor row.
                        lngDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                        ' Integer division drops the fraction of a year, so 548 days and 547
                        ' days both give 1 year.
                        lngDias = lngDias \ 365
                        Dim x = Decimal.Truncate(lngDias)
                        lngDias = Convert.ToInt32(x)
                        ' Less than a whole year still looks up the row for 1 year.
                        lngDias = IIf(lngDias <= 0, 1, lngDias)

                        dblVacacionesProporcionales = 0

                        ' Only the first row's VACACIONES_DIF is read. A Nothing table or a DBNull
                        ' value leaves zero days. An empty table makes Rows(0) throw, which ends
                        ' in the message box with 20A only partly updated.
                        ColFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", lngDias)

                        If Not ColFactores Is Nothing Then
                            rowFactor = ColFactores.Rows(0)
                            dblVacacionesProporcionales = IIf(Not IsDBNull(rowFactor("VACACIONES_DIF")), rowFactor("VACACIONES_DIF"), 0)
                        End If

                        ' In this branch the amount is marked taxable but is not added to PGR1,
                        ' unlike the other two branches.
                        .Item("20A").Cap1 = dblVacacionesProporcionales
                        .Item("20A").Total = dblVacacionesProporcionales * TRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0.0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If

                ' DVAC is overwritten with 20A's Cap1 on every path. On the captured path Cap1 can
                ' be zero when Cap2 supplied the amount, and then DVAC becomes zero.
                mCONCEPTOS("DVAC").Total = mCONCEPTOS.Item("20A").Cap1

                ' Concept 21 gets 20A's days and is marked captured only when it had no Cap3, no
                ' Cap1 and no capture. That sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' path with these days.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Dispatches the vacation premium, concept 21, to one of two routines from the base class.
    ''' Because p_20A_VacacionesProporcion marks a blank concept 21 as captured, calling it first
    ''' usually leads here to the captured routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus, concept 30. It then splits the bonus into exempt
    ''' EX30 and a taxable remainder that is added to PGR2, not PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim FechaInicioAño As Date
                Dim lngRegistro As Integer
                Dim lngDias As Integer
                Dim dblAguinaldoProporcionales As Double
                Dim dblTotalAguinaldo As Double
                Dim TRABAJADOR As CLS_TRABAJADOR
                Dim PERIODO As CLS_PERIODO
                Dim dtAusentimos As DataTable
                Dim filasAusent As DataRow()
                Dim SQL As String
                Dim CantReg As Integer
                Dim exc As Double
                Dim ColFactores As DataTable
                Dim rowFactor As DataRow
                Dim lngDiasInhabiles As Integer

                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' A captured 30 treats Cap1, then Cap2, as an amount rather than days; if both are
                ' zero the total is zero. The exemption split further down still applies.
                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0
                    End If

                Else
                    'Si no es finiquito por renuncia
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then

                        ' Counting starts on 1 January of the year of the leave date.
                        FechaInicioAño = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A hire date inside the year moves the start of the count forward to that
                        ' date.
                        If mFINIQUITO.FechaIngreso >= FechaInicioAño Then FechaInicioAño = mFINIQUITO.FechaIngreso

                        dtAusentimos = TRABAJADOR.GetAusentismos()
                        'debe calcular los ausentismos que hayan habido
                        If Not dtAusentimos Is Nothing Then
                            SQL = "(fecha_ausentismo>=#" + Format(FechaInicioAño, "MM/dd/yyyy") + "#) AND " + _
                                "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " + _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                            ' Every absence row of type F, P, X or S between the start and
                            ' FechaBaja counts as one day and is subtracted below. If
                            ' GetAusentismos returns Nothing, CantReg keeps its default of zero.
                            filasAusent = dtAusentimos.Select(SQL)
                            CantReg = filasAusent.Length
                        End If

                        ' Days from the start to FechaBaja, minus absences, plus one so both end
                        ' days count. A leave date before the start gives zero. Example: DateDiff
                        ' 99 and 4 absences give 99 − 4 + 1 = 96.
                        lngDias = DateDiff(DateInterval.Day, FechaInicioAño, mFINIQUITO.FechaBaja)
                        lngDias = lngDias - CantReg

                        If mFINIQUITO.FechaBaja >= FechaInicioAño Then
                            lngDias += 1
                        Else
                            lngDias = 0
                        End If


                        ' Bonus days are PrestacionAguinaldo / 365 for each counted day. Cap1
                        ' keeps the days and Total the amount. Example: PrestacionAguinaldo 15 and
                        ' 96 days give about 3.945 days; at SueldoDiario 400 that is about
                        ' 1578.08.
                        dblAguinaldoProporcionales = TRABAJADOR.PrestacionAguinaldo / 365
                        lngRegistro = lngDias

                        dblTotalAguinaldo = dblAguinaldoProporcionales * lngRegistro * TRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = dblAguinaldoProporcionales * lngRegistro
                        .Item("30").Total = dblTotalAguinaldo


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                        ' Same whole-year lookup as in p_20A_VacacionesProporcion, using the
                        ' AGUINALDO_DIF column instead.
                        lngDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                        lngDias = lngDias \ 365
                        Dim x = Decimal.Truncate(lngDias)
                        lngDias = Convert.ToInt32(x)
                        lngDias = IIf(lngDias <= 0, 1, lngDias)

                        lngRegistro = 0

                        ColFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", lngDias)

                        If Not ColFactores Is Nothing Then
                            rowFactor = ColFactores.Rows(0)
                            ' The factor is assigned to the Integer lngRegistro, so a fractional
                            ' value is rounded to whole days before it becomes Cap1 and the
                            ' amount.
                            lngRegistro = IIf(Not IsDBNull(rowFactor("AGUINALDO_DIF")), rowFactor("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = lngRegistro
                        .Item("30").Total = lngRegistro * TRABAJADOR.SueldoDiario

                    End If

                End If

                ' The exempt room is 30 times the value from GetSalarioMinimo_, minus what EX30
                ' has already accumulated this year, with a floor of zero. Example: 200 × 30 =
                ' 6000. With 2000 already exempt the room is 4000, so a 5000 bonus gives 4000
                ' exempt and 1000 to PGR2.
                exc = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                exc = exc - mANUALES.Item("EX30").AcumuladoAnual
                exc = IIf(exc < 0, 0, exc)

                If .Item("30").Total > exc Then
                    .Item("EX30").Total = exc
                    .Item("PGR2").Total += ((.Item("30").Total - .Item("EX30").Total))
                    .Item("30").Exento = exc
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' Here the whole bonus fits under the room, so the taxable difference is zero
                    ' and PGR2 gains nothing. EX30 is not added to EXEN in this routine.
                    .Item("PGR2").Total += ((.Item("30").Total - .Item("EX30").Total))
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indemnity, concept 32. No exempt split is made here; c_EXENTOS_INDEMNIZACION_
    ''' sets Exento and Gravado later.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' A capture is honoured only when the key is not "F05". In that case the order is Cap1
            ' days at SueldoDiario, then Cap2, then Cap3 as direct amounts.
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If

                Else
                    ' Without a usable capture, the first non-zero of AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias decides the
                    ' result. Months become days at 30 each. Example: 3 months at SueldoDiario 400
                    ' give Cap1 90 and a total of 36000. If all four are zero, Cap1 and Total keep
                    ' their earlier values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If

                    Else
                        ' For "F05" the daily rate is the concept's own Cap3, not SueldoDiario, so
                        ' Cap3 must be set before this call. With Cap3 at zero the month and day
                        ' branches give a zero total.
                        If mFINIQUITO.AntiguedadMonto <> 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0.0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0.0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0.0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the years-based indemnity, concept 32A. The result is added to PGR3 and marked
    ''' fully taxable until c_EXENTOS_INDEMNIZACION_ splits it.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim dblAntiguedades As Double
                Dim dblSalarioMinimo As Double
                Dim dblMontoAntiguedad As Double
                Dim dblAntiguedadProporcional As Double

                dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' A captured 32A takes Cap1, then Cap2, as an amount, or zero if both are empty.
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0.0
                    End If

                Else

                    ' The key "F03" and an Antiguedad of 15 or more each run the same formula on
                    ' the same inputs. When both hold, the second block recomputes the same
                    ' values.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then


                        dblAntiguedadProporcional = mFINIQUITO.AntiguedadDias
                        dblAntiguedadProporcional = dblAntiguedadProporcional / 365

                        ' AntiguedadDias / 365 is rounded up to the next whole year when its
                        ' fraction is 0.49 or more; otherwise the fraction is kept. Example: 2010
                        ' days give 5.507, which becomes 6. 2000 days give 5.479, which stays as
                        ' it is.
                        If dblAntiguedadProporcional - Decimal.Truncate(dblAntiguedadProporcional) >= 0.49 Then
                            dblAntiguedadProporcional = Decimal.Truncate(dblAntiguedadProporcional) + 1
                        Else
                            dblAntiguedadProporcional = (mFINIQUITO.AntiguedadDias / 365)
                        End If

                        ' Cap1 is those years × Antiguedad × 365, and Total is SueldoDiario times
                        ' Cap1.
                        mCONCEPTOS("32A").Cap1 = dblAntiguedadProporcional * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then

                        dblAntiguedadProporcional = mFINIQUITO.AntiguedadDias
                        dblAntiguedadProporcional = dblAntiguedadProporcional / 365

                        If dblAntiguedadProporcional - Decimal.Truncate(dblAntiguedadProporcional) >= 0.49 Then
                            dblAntiguedadProporcional = Decimal.Truncate(dblAntiguedadProporcional) + 1
                        Else
                            dblAntiguedadProporcional = (mFINIQUITO.AntiguedadDias / 365)
                        End If

                        mCONCEPTOS("32A").Cap1 = dblAntiguedadProporcional * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                    End If

                End If

                ' Whatever 32A holds is added to PGR3. That includes an earlier total left in
                ' place when neither condition applied.
                .Item("PGR3").Total += ((mCONCEPTOS.Item("32A").Total))

                mCONCEPTOS("32A").Exento = 0.0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 32B from a capture only. Its total, new or left from before, goes fully to
    ''' PGR2 as taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is taken first, then Cap2, as an amount. Without a capture the existing
                ' total is kept and still reaches PGR2 below.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0.0
                    End If

                End If

            End With

            With mCONCEPTOS

                .Item("PGR2").Total += ((mCONCEPTOS.Item("32B").Total))

                mCONCEPTOS("32B").Exento = 0.0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the seniority premium, concept 33. The daily base is capped at twice
    ''' gPARAMS02.SalarioMinimoZona, not the value from GetSalarioMinimo_. No PGR or exempt split is
    ''' done here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim antig As Double
            Dim dblMontoAntiguedad As Double
            Dim dblMontoAntiguedadProporcional As Double
            Dim SalarioMinimo As Double


            SalarioMinimo = gPARAMS02.SalarioMinimoZona

            If (mCONCEPTOS.Item("33")).Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a zone minimum of 200 makes the cap 400. A SueldoDiario of 500 is
                    ' above it, so Cap1 days are paid at 400; a SueldoDiario of 350 is paid as it
                    ' stands.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0
                End If

            Else

                ' The key "F03" and an Antiguedad of 15 or more run identical blocks, so when both
                ' hold the second repeats the same result.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    antig = mFINIQUITO.Antiguedad

                    ' mFINIQUITO.Antiguedad rounds up when its fraction is 0.49 or more and is
                    ' truncated otherwise. Unlike 32A, no fraction survives. Example: 7.5 gives 8
                    ' and 7.3 gives 7.
                    If antig - Decimal.Truncate(antig) >= 0.49 Then
                        antig = Decimal.Truncate(antig) + 1
                    Else
                        antig = Decimal.Truncate(antig)
                    End If

                    ' Total is capped base × PrimaAntiguedad × rounded years, and Cap1 records
                    ' PrimaAntiguedad. Example: base 400, PrimaAntiguedad 12 and 8 years give
                    ' 38400.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = SalarioMinimo * 2 * mFINIQUITO.PrimaAntiguedad * antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * antig
                    End If

                End If

                If mTRABAJADOR.Antiguedad >= 15 Then

                    antig = mFINIQUITO.Antiguedad

                    If antig - Decimal.Truncate(antig) >= 0.49 Then
                        antig = Decimal.Truncate(antig) + 1
                    Else
                        antig = Decimal.Truncate(antig)
                    End If

                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = SalarioMinimo * 2 * mFINIQUITO.PrimaAntiguedad * antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * antig
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finishes concept 40B. Only a capture replaces the total; otherwise the amount already
    ''' present is kept. In both cases it is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblAuxDiasDescansoXVacaciones As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += ((.Item("40B").Total))

                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function


    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblAuxDiasDescansoXVacaciones As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR


                ' Cap2 wins over Cap1. The chosen amount is also copied into 53E's total.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                ' Added to PGR1 even when not captured, so any earlier 41A total counts as
                ' taxable.
                .Item("PGR1").Total += ((.Item("41A").Total))

                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblAuxDiasDescansoXVacaciones As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS

                TRABAJADOR = mTRABAJADOR


                ' A captured 41C pays Cap1 days at SueldoDiario and overwrites 40B's total with
                ' the same amount. Since p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier in
                ' ProcesarCalculoFiniquito, 40B's earlier PGR1 contribution stays in place.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += ((.Item("41C").Total))

                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles the worker's savings fund, concept 44, as fully exempt and sets EX44.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this routine must run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO

        Try
            ' A capture takes the first non-zero of Cap1, Cap2 and Cap3. EX44 is assigned, not
            ' accumulated.
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' Without a capture the balance of saldo 54 starts the total when that balance
                    ' exists. Otherwise the earlier total stays, and concept 42's total is added
                    ' on top in either case.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' EX44 is set here; p_44A_LiquidacionFondoAhorroEmpresa then adds the company
                    ' share to it.
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO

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
                        .Total = 0.0
                    End If
                    .Exento = .Total

                    ' The company share is added onto EX44, which must already hold the worker's
                    ' share from p_44_LiquidacionFondoAhorroTrabajador.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Concept 42's total is added here as it is in
                    ' p_44_LiquidacionFondoAhorroTrabajador, so it counts in both totals and twice
                    ' in EX44.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers, concept 45. The exempt part is recorded on concept 49 and EX49, not
    ''' on 45 itself.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim DiasNomina_Vigentes As Double
            Dim PORCENTAJE As Double
            Dim Dias As Double
            Dim dblTopeMensual As Double
            Dim lngDias As Integer
            Dim dblSalarioMinimo As Double
            Dim dblSalarioMensual As Double
            Dim dblAcumuladoMensual As Double
            Dim dblNetoPeriodo As Double
            Dim dblProporcional As Double
            Dim filas As DataRow()
            Dim sql As String
            Dim trab_fech_baj As Integer
            Dim fech_ini_nom As Integer
            Dim anterior As New DateTime
            Dim sig As New DateTime
            Dim vueltas As Integer
            Dim i As Integer
            Dim sql2 As String
            Dim tipo_nomina As String

            Dim PERIODO As CLS_PERIODO

            PERIODO = mPERIODO

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                Dim ANTERIOR_ As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                Dim ACTUAL_ As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

                DiasNomina_Vigentes = ANTERIOR_ + ACTUAL_

                ' DNOM is used whenever it is non-zero; otherwise DVIG is used. With both at zero
                ' the count stays 0. Because lngDias is an Integer, fractional day totals are
                ' rounded on assignment.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    lngDias = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    lngDias = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    lngDias = .Item("DNOM").Total
                End If

                ' SEPD and DPEND days are added to the count.
                lngDias = lngDias + .Item("SEPD").Total + .Item("DPEND").Total

                dblSalarioMinimo = gPARAMS02.SalarioMinimoZona

                ' dblProporcional works out to SalarioMinimoZona × days, since the /30 and ×30
                ' cancel. Example: 200 and 15 days give 3000.
                dblTopeMensual = (dblSalarioMinimo * 30)

                dblProporcional = ((dblTopeMensual / 30) * lngDias)

                Dim dblMonto As Double = 0.0
                .Item("45").Total = dblMonto

                ' A capture takes Cap1, replaced by Cap2 when Cap2 is non-zero. Otherwise the
                ' amount is SueldoDiario × days × a percentage chosen by the first letter of
                ' TipoTrabajador: "S" uses ValesDespensaSp and any other letter ValesDespensaCp.
                If .Item("45").Capturado Then
                    dblMonto = .Item("45").Cap1
                    If .Item("45").Cap2 <> 0 Then dblMonto = .Item("45").Cap2
                Else
                    Dim dblPorcentaje As Double

                    Select Case Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1)
                        Case "S"
                            dblPorcentaje = gPARAMS02.ValesDespensaSp
                        Case Else
                            dblPorcentaje = gPARAMS02.ValesDespensaCp
                    End Select

                    dblMonto = TRABAJADOR.SueldoDiario * lngDias * dblPorcentaje
                End If

                .Item("45").Total = dblMonto

                ' The cap, the rounding and the exempt split only run for a non-zero amount
                ' without a Cap2 override. A Cap2 override sets 45 and nothing else.
                If dblMonto <> 0 And .Item("45").Cap2 = 0 Then
                    If dblProporcional > 0 Then
                        'Validacion para ver si no traemos mas del tope del mes
                        If dblMonto + mANUALES.Item("45").AcumuladoMensual > dblProporcional Then
                            dblMonto = dblProporcional
                        End If
                    End If

                    ' Rounds to a whole number, with an exact .5 going down. Example: 1234.5 gives
                    ' 1234 and 1234.51 gives 1235. This only changes the local amount; 45's total
                    ' keeps the value set above.
                    If dblMonto - Decimal.Truncate(dblMonto) > 0.5 Then
                        dblMonto = Decimal.Truncate(dblMonto) + 1
                    Else
                        dblMonto = Decimal.Truncate(dblMonto)
                    End If

                    ' The exempt part is the whole 45 total when it plus the monthly accumulation
                    ' fits under dblProporcional, and dblProporcional otherwise. Example: 4000
                    ' with nothing accumulated and a limit of 3000 gives 3000 exempt and 1000 to
                    ' PGR1.
                    dblNetoPeriodo = IIf((.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= dblProporcional, .Item("45").Total, dblProporcional)

                    .Item("EX49").Total = dblNetoPeriodo

                    .Item("EXEN").Total += .Item("EX49").Total

                    .Item("PGR1").Total += ((.Item("45").Total - .Item("EX49").Total))

                    .Item("49").Exento = dblNetoPeriodo


                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement, concept 45A. Only a capture produces an amount; the result
    ''' is fully taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblSueldoDiario As Double
            Dim dblSueldoSEPD As Double
            Dim dblSueldoDPEND As Double
            Dim dblSueldoBase As Double
            Dim DiasCalculo As Double
            Dim dblSalarioMinimo As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim angMes As Double
            Dim lngDias As Double
            Dim dblSalarioMensual As Double
            Dim dblMontoVales As Double
            Dim PERIODO As CLS_PERIODO

            PERIODO = mPERIODO

            With mCONCEPTOS
                ' Reset first, so an uncaptured 45A ends at zero and adds nothing to PGR1.
                .Item("45A").Total = 0.0

                TRABAJADOR = mTRABAJADOR

                TRABAJADOR.LoadKardexBasico()

                angMes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                ' DiasCalculo is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO for this run. It is the
                ' only day count that drives the amount below.
                DiasCalculo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasCalculo = DiasCalculo - .Item("DAUS").Total
                DiasCalculo = DiasCalculo + .Item("DIASO").Total

                With mANUALES

                    ' The same sum over the month's accumulated values is added into lngDias.
                    ' lngDias does not feed the amount.
                    lngDias = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    lngDias = lngDias - .Item("DAUS").AcumuladoMensual
                    lngDias = lngDias + .Item("DIASO").AcumuladoMensual

                End With

                lngDias = DiasCalculo + lngDias

                dblSalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                ' The cap is 30 times the value from GetSalarioMinimo_, rounded to a whole number
                ' with Math.Round, which rounds midpoints to even.
                dblSalarioMensual = dblSalarioMinimo * 30
                dblSalarioMensual = System.Math.Round(dblSalarioMensual, 0)

                ' Cap2 is a direct amount. Otherwise Cap1 is prorated by DiasCalculo / 30 and
                ' capped. Example: Cap1 900 and 20 days give 600.
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasCalculo

                        If .Item("45A").Total > dblSalarioMensual Then
                            .Item("45A").Total = dblSalarioMensual
                        End If

                    End If
                Else

                End If

                .Item("PGR1").Total += ((.Item("45A").Total))

                .Item("45A").Exento = 0.0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the savings bank, concept 49Y. It takes a capture or the balance of saldo 64 and
    ''' leaves taxes and totals to later steps.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                        .Total = 0.0
                    End If
                Else
                    ' A missing saldo 64 leaves the earlier total in place.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings interest, concept 49Z, only from a capture, taking the first non-zero of
    ''' Cap1, Cap2 and Cap3.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                        .Total = 0.0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes this run's tax, concept 51, or the subsidy, concept 51A, on a monthly base. Each
    ''' amount is net of what the month has already withheld or credited. It is reached when
    ''' gPARAMS02.ISPTProyectaPeriodo is 1 or 3.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim PercepcionActual As Double
            Dim CreditoSubsidioActual As Double
            Dim ImpuestoActual As Double
            Dim AcumuladoImpuesto As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Credito As Double
            Dim ImpuestoPeriodo As Double
            Dim Factor As Double
            Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO
            Dim secuencia As Integer
            Dim dblDiasLaborados As Double
            Dim dblISPTActual As Double
            Dim ImpuestoPeriodoMes As Double

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            secuencia = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            With mCONCEPTOS

                ' Payable days, used only to prorate a negative net amount into 51A.
                dblDiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                If secuencia <= 0 Then secuencia = 1

                ' A captured PGR1 makes Cap1 the whole base and ignores the month's accumulation.
                ' Otherwise the base is this run's PGR1 plus PGR1 accumulated in the month.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PercepcionActual = .Item("PGR1").Total
                Else
                    PercepcionActual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                'No obtenemos el factor, ni la division entre la percepcion anual 
                TablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercepcionActual)
                ' The tax bracket from GetTablaImpuestos113 and the credit row from
                ' GetTablaImpuestos115 are both chosen by the same base.
                TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercepcionActual)
                TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercepcionActual)


                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    ' Tax is (base − LimiteInferior) × Excedente / 100 + CuotaFija. Example: base
                    ' 10000, limit 8000, Excedente 20 and CuotaFija 900 give 2000 × 0.2 + 900 =
                    ' 1300.
                    LimiteInferior = TablaImpuesto.LimiteInferior
                    CuotaFija = TablaImpuesto.CuotaFija
                    Factor = TablaImpuesto.Excedente / 100

                    ImpuestoPeriodo = ((PercepcionActual - LimiteInferior) * Factor) + CuotaFija
                    ' IMP1 already withheld this month is subtracted. With 500 accumulated, IMP1
                    ' becomes 800.
                    .Item("IMP1").Total = ImpuestoPeriodo - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    ' The credit is the row's CuotaFija minus the CRED already applied this month.
                    Credito = TablaCredito.CuotaFija
                    .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' A positive net goes to 51 and clears 51A. A zero or negative net clears 51
                ' instead.
                ImpuestoPeriodoMes = .Item("IMP1").Total - .Item("CRED").Total

                If ImpuestoPeriodoMes > 0 Then
                    .Item("51").Total = ImpuestoPeriodoMes
                    .Item("51A").Total = 0.0
                Else
                    .Item("51").Total = 0.0
                    ' A negative net is prorated by payable days. Example: −300 and 15 days give
                    ' 51A = −150.
                    ImpuestoPeriodoMes = (ImpuestoPeriodoMes / 30) * dblDiasLaborados
                    .Item("51A").Total = ImpuestoPeriodoMes
                End If

                ' Captured values override the computed ones. When both 51 and 51A are captured,
                ' 51A is applied last, so 51 ends at zero.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0.0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0.0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets deduction 53 from a capture or from voucher concept 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 wins when captured. Otherwise a negative 45 gives zero and any other value
                ' is copied.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0.0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the savings fund through concept 54B, from a capture or from the fund balances.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dblAcumuladoMensual As Double
            ' Despite the variable's name, this is 54B's annual accumulation.
            dblAcumuladoMensual = mANUALES.Item("54B").AcumuladoAnual

            Dim Concepto As CLS_CONCEPTO
            Concepto = mCONCEPTOS.Item("54B")

            With mCONCEPTOS
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0.0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' The refund is saldo 54 + saldo 54A + twice concept 42 − the year's 54B.
                        ' Example: 5000 + 5000 + 600 − 1000 = 9600. Only the presence of saldo 54
                        ' is checked.
                        Concepto.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + ((.Item("42").Total) * 2) - dblAcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes credit deduction 56 by credit type, from a capture or from days and the credit
    ''' value. ProcesarCalculoFiniquito calls it only when DVIG is positive.
    ''' </summary>
    Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblSalarioMinimo As Double
            Dim dblDiasBimestre As Integer
            Dim dblSalarioBimestral As Double
            Dim dblDescuentoFijo As Double = 0.0
            Dim Dias As Double
            Dim DiasCalcular As Integer
            Dim dblVsmzD As Double
            Dim PERIODO As CLS_PERIODO
            Dim DiasDescanso As Double
            Dim DiasIncapacidades As Double
            Dim DiasAusentimos As Double
            Dim filas As DataRow()
            Dim SQL As String
            Dim TRABAJADOR As CLS_TRABAJADORc

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            ' This is the number of days in FechaInicial's month, despite the variable's name.
            ' Types 1, 2 and 4 use it.
            dblDiasBimestre = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            With mCONCEPTOS.Item("56")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 forces zero. Other values compute only for
                    ' TipoCredito 1 to 4; any other type leaves the total as it was.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                            ' In proportional mode the days are DiasCalculoInfonavit minus
                            ' every absence row (F, O, P, R, S) and incapacity row (I, M, T)
                            ' since the credit start, floored at zero. The date bounds are
                            ' written as #MM/dd/yyyy# date literals.
                            If mTRABAJADOR.InfonavitProporcional Then
                                Dias = mTRABAJADOR.DiasCalculoInfonavit

                                'Se toma desde el inicio de credito
                                SQL = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fha194>=#" + Format(TRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") + "# and fha194<=#" + Format(PERIODO.FechaFinal, "MM/dd/yyyy") + "#) and (tipo IN ('F','O','P','R','S'))"

                                filas = MOD_TABLAS.gdtFALTAS.Select(SQL)

                                DiasAusentimos = filas.Length

                                SQL = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (FECHA>=#" + Format(TRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") + "# and FECHA<=#" + Format(PERIODO.FechaFinal, "MM/dd/yyyy") + "#) and (tipo in ('I','M','T'))"

                                filas = MOD_TABLAS.gdtINCAPACIDADES.Select(SQL)

                                DiasAusentimos += filas.Length
                                Dias = Dias - DiasAusentimos

                                If Dias <= 0 Then Dias = 0
                            Else

                                ' Outside proportional mode the days are DVIG + DVAC + DIASC +
                                ' DPEND + SEPD.
                                Dias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                            End If

                            ' Types 1 and 4 compute a percentage. If FechaOtorgamiento is not
                            ' later than the literal cut-off, the percentage comes from the range
                            ' table; otherwise ValorCredito is used directly.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                    dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    dblVsmzD = mTRABAJADOR.SueldoIntegrado / dblSalarioMinimo

                                    ' The range is matched on SueldoIntegrado divided by the value
                                    ' from GetSalarioMinimo_. A ValorCredito of 20, 25 or 30
                                    ' selects the column of that name, and any other value is used
                                    ' as the percentage itself. With no matching row the
                                    ' percentage stays 0.
                                    filas = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblVsmzD & " AND Rango_superior >= " & dblVsmzD)
                                    If filas.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            dblDescuentoFijo = CType(filas(0)("20%"), Double)
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            dblDescuentoFijo = CType(filas(0)("25%"), Double)
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            dblDescuentoFijo = CType(filas(0)("30%"), Double)
                                        Else
                                            dblDescuentoFijo = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    dblDescuentoFijo = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: percentage 20, SueldoIntegrado 500 and 30 days give 20
                                ' × 500 × 30 / 100 = 3000.
                                .Total = ((dblDescuentoFijo * (mTRABAJADOR.SueldoIntegrado * Dias)) / 100)

                                Dim dblMontoDescuento As Double
                                dblMontoDescuento = ((mTRABAJADOR.SueldoIntegrado * dblDiasBimestre * (dblDescuentoFijo / 100)))

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 spreads ValorCredito over the month's days. Example: 3100
                                ' in a 31-day month for 20 days gives 2000.
                                .Total = (mTRABAJADOR.ValorCredito / dblDiasBimestre) * Dias
                                Dim dblMontoDescuento As Double

                                dblMontoDescuento = mTRABAJADOR.ValorCredito
                                dblMontoDescuento = ((dblMontoDescuento / 30) * dblDiasBimestre)

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                dblSalarioMinimo = gPARAMS02.SalarioMinimoDf
                                ' Type 3 uses SalarioMinimoDf × ValorCredito × 2 over Dias_Bim,
                                ' times Dias plus DAUS. Example: 200 × 10 × 2 / 60 × 30 = 2000.
                                .Total = (((dblSalarioMinimo * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * (Dias + mCONCEPTOS.Item("DAUS").Total)

                                Dim dblMontoDescuento As Double
                                dblMontoDescuento = dblSalarioMinimo * mTRABAJADOR.ValorCredito
                                dblMontoDescuento = ((dblMontoDescuento) / 30) * dblDiasBimestre
                            End If
                        End If
                    Else
                        .Total = 0.0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues, concept 58, from a capture, a fixed amount or a share of daily pay.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim dblFaltas As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SalarioMinimoZona As Double
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS

                SalarioMinimoZona = gPARAMS02.SalarioMinimoZona

                ' Reset first, so a worker with zero DVIG and no capture is charged nothing.
                .Item("58").Total = 0.0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    'Recibimos que no hay que cobrarle una cuota sindical a los que son de base
                    If .Item("DVIG").Total <> 0.0 Then

                        ' Inside the DVIG check, And binds tighter than Or. The fixed
                        ' CuotaSindicalMonto applies either to category "S" with a non-zero amount
                        ' and a company key outside the listed set, or to one listed company key
                        ' paired with any other branch key. The second case ignores category and
                        ' amount.
                        If (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0.0 And _
                            (Not TRABAJADOR.ClaveCompania.Trim = "001" And Not TRABAJADOR.ClaveCompania.Trim = "002" And Not TRABAJADOR.ClaveCompania.Trim = "003" And _
                             Not TRABAJADOR.ClaveCompania.Trim = "004" And Not TRABAJADOR.ClaveCompania.Trim = "006" And _
                             Not TRABAJADOR.ClaveCompania.Trim = "012" And Not TRABAJADOR.ClaveCompania.Trim = "009")) Or _
                        TRABAJADOR.ClaveCompania.Trim = "005" And Not TRABAJADOR.ClaveSucursal.Trim = "005" Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Other "S" category workers pay 3% of SueldoDiario for each day of
                            ' DVIG + DPEND − DAUS. Example: 400 × 0.03 × 14 = 168. Any other
                            ' category pays nothing.
                            dblFaltas = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total

                            .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * dblFaltas
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges concept 58A only for two company keys, category "S" and at least one DNOM day.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then

                    If (TRABAJADOR.CategoriaFactor.Trim = "S") And (.Item("DNOM").Total >= 1) Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' Tops the month up to 69. Example: with 20 accumulated, 49 is
                            ' charged. At 69 or more the total is left as it was, not zeroed.
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then

                    If (TRABAJADOR.CategoriaFactor.Trim = "S") And (.Item("DNOM").Total >= 1) Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' Tops the month up to 5. With 3 accumulated the charge is 2.
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges insurance concept 66 only when credit 56 has a non-zero total, so
    ''' d_56_CreditoInfonavitFIN must run first.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS
                ' A capture takes the first non-zero of Cap1, Cap2 and Cap3; when all are zero the
                ' fallback to Cap1 gives zero.
                If .Item("56").Total <> 0.0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Tops the bimester up to gPARAMS02.PolizaSeguroInfonavit. Example: 15
                        ' with 10 accumulated gives 5; at or above the policy amount it gives
                        ' zero.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0.0
                        End If
                    End If
                Else
                    .Item("66").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MontoPendiente As Double

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' Only a capture sets 99; otherwise the earlier total stays.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives DNOM, the payable days, from DiasTrabajados less leave and absences. In the
    ''' PagoVigencia branch that is not "SI" it also rebuilds DAUS from the eight absence kinds.
    ''' </summary>
    Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DiasDescansoXVacaciones As Double = 0.0
        Dim DiasAusentimos As Double = 0.0
        Dim DiasAuxT1 As Double = 0.0
        Dim lngEjercicio As Integer
        Dim lngMes As Integer
        Dim lngMesAcumula As Integer
        Dim dblDiasFaltas As Double
        Dim dblDiasIncapacidaes As Double

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS

                ' A captured DNOM also overwrites DVIG with Cap1. A captured DVIG copies DVIG's
                ' current total, so c_DVIG_DiasTrabajadosFIN must run first.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ElseIf .Item("DVIG").Capturado Then
                    .Item("DNOM").Total = .Item("DVIG").Total
                Else

                    If gPARAMS02.PagoVigencia = "SI" Then

                        .Item("DNOM").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                        Dim sTemp As Double

                        sTemp = .Item("DNOM").Total

                        ' With PagoVigencia "SI" the result is DiasTrabajados − DVAC + SEPD.
                        ' DiasAusentimos and DiasAuxT1 are still zero here, so they subtract
                        ' nothing.
                        .Item("DNOM").Total = sTemp - (DiasAusentimos + DiasAuxT1) + .Item("SEPD").Total


                    Else

                        ' Otherwise SEPD is added to DiasTrabajados, then DVAC and DIASC are taken
                        ' off, with a floor of 0.
                        Dim nDiasTrabajados As Double = TRABAJADOR.DiasTrabajados + .Item("SEPD").Total

                        Dim dias_vacaciones As Double = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total

                        Dim diasAusentismosPeriodo As Double = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total

                        .Item("DNOM").Total = nDiasTrabajados - dias_vacaciones

                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0.0

                        ' Each absence kind's Cap1 is set to its total so that DAUS's Cap1 and
                        ' Total both become the same eight-way sum.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total


                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 +
                           .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                        ' This replaces the DAUS total set earlier by c_DAUS_DiasDeAusentismos.
                        ' Example: 2 F days, 3 incapacity days and 1 R day give 6.
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                        .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                        .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total



                        ' Example: 15 worked + 2 SEPD − 3 DVAC = 14, then minus 6 DAUS gives 8.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                    End If

                End If
                ' A final floor of zero, which also covers captured values.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG, the days worked, for ProcesarCalculoFiniquito.
    ''' </summary>
    Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DiasVacaciones As Double = 0.0
        Dim DiasAusentimos As Double = 0.0
        Dim lngEjercicio As Integer
        Dim lngMes As Integer
        Dim lngMesAcumula As Integer
        Dim dblDiasFaltas As Double

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    ' Paid leave kinds (DVAC, DIASC, DPXP, DMAT and DDEF) are taken off
                    ' DiasTrabajados. The absence sum is used only by the rule below.
                    DiasVacaciones = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total
                    DiasAusentimos = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                    .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasVacaciones


                    If gPARAMS02.PagoVigencia = "NO" Then


                        ' With PagoVigencia "NO", a period whose Categoria starts with "Q" and has
                        ' 15 or more absence days gets exactly 15. Example: DiasTrabajados 15 and
                        ' DVAC 2 would give 13, but with 16 absence days DVIG becomes 15.
                        If Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasAusentimos >= 15 Then
                            .Item("DVIG").Total = 15.0
                        End If
                    End If

                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0.0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general incapacity days, DINCAP, from the worker's absence table. The count is not
    ''' capped, it runs whatever PagoVigencia says, and Cap1 is not set.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtAusentimos As DataTable
        Dim fecha_inicio_periodo As Date
        Dim fecha_fin_periodo As Date
        Dim cantidad_incap As Integer
        Dim cantidad_incap2 As Integer
        Dim contadorIncapacidades As Integer
        Dim filas As DataRow()
        Dim sql As String
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            ColConceptos = mCONCEPTOS
            PERIODO = mPERIODO
            cantidad_incap = 0
            cantidad_incap2 = 0
            contadorIncapacidades = 0

            With ColConceptos

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    ' A TipoCorteIncapacidades of "A" uses the cut-off window; any other value
                    ' uses the period dates.
                    If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                        fecha_inicio_periodo = PERIODO.FechaCorteInicial
                        fecha_fin_periodo = PERIODO.FechaCorteFinal
                    Else
                        fecha_inicio_periodo = PERIODO.FechaInicial
                        fecha_fin_periodo = PERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts at
                    ' that date, so days before it are ignored.
                    If (TRABAJADOR.FechaUltimoMov >= fecha_inicio_periodo And TRABAJADOR.FechaUltimoMov <= fecha_fin_periodo) Then
                        fecha_inicio_periodo = TRABAJADOR.FechaUltimoMov
                    End If

                    dtAusentimos = TRABAJADOR.GetAusentismos()

                    ' Each 'I' row in the window counts as one day. A Nothing table gives zero.
                    If Not dtAusentimos Is Nothing Then
                        sql = "(fecha_ausentismo>=#" + Format(fecha_inicio_periodo, "MM/dd/yyyy") + "#) AND " + _
                           "(fecha_ausentismo<=#" + Format(fecha_fin_periodo, "MM/dd/yyyy") + "#) AND " + _
                           "(tipo_ausentismo IN ('I'))"

                        filas = dtAusentimos.Select(sql)
                        contadorIncapacidades = filas.Length
                    End If
                    .Item("DINCAP").Total = contadorIncapacidades
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days, DIASM, from MOD_TABLAS.gdtINCAPACIDADES. It is computed
    ''' only when PagoVigencia is "NO"; otherwise DIASM keeps its previous value.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fecha_inicio_periodo As Date
        Dim fecha_fin_periodo As Date
        Dim contadorIncapacidades As Integer
        Dim filas As DataRow()
        Dim sql As String
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            ColConceptos = mCONCEPTOS
            PERIODO = mPERIODO
            contadorIncapacidades = 0

            With ColConceptos

                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                            fecha_inicio_periodo = PERIODO.FechaCorteInicial
                            fecha_fin_periodo = PERIODO.FechaCorteFinal
                        Else
                            fecha_inicio_periodo = PERIODO.FechaInicial
                            fecha_fin_periodo = PERIODO.FechaFinal
                        End If

                        If (TRABAJADOR.FechaUltimoMov >= fecha_inicio_periodo And TRABAJADOR.FechaUltimoMov <= fecha_fin_periodo) Then
                            fecha_inicio_periodo = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The worker key's quotes are doubled so the Select filter string stays
                        ' well formed. Only rows with clasificacion 'M' count.
                        sql = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (FECHA>=#" + Format(fecha_inicio_periodo, "MM/dd/yyyy") + "# and FECHA<=#" + Format(fecha_fin_periodo, "MM/dd/yyyy") + "#) and (clasificacion ='M')"

                        filas = MOD_TABLAS.gdtINCAPACIDADES.Select(sql)
                        contadorIncapacidades = filas.Length

                        ' A ClaveTipoNomina of "1" caps the count at 6. Example: 9 rows give 6.
                        If (TRABAJADOR.ClaveTipoNomina.Trim = "1" And contadorIncapacidades > 6) Then contadorIncapacidades = 6

                        .Item("DIASM").Cap1 = contadorIncapacidades
                        .Item("DIASM").Total = contadorIncapacidades
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity days, DIAST, the same way with clasificacion 'T'. The same
    ''' PagoVigencia gate and cap of 6 apply.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fecha_inicio_periodo As Date
        Dim fecha_fin_periodo As Date
        Dim contadorIncapacidades As Integer
        Dim filas As DataRow()
        Dim sql As String
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            ColConceptos = mCONCEPTOS
            PERIODO = mPERIODO
            contadorIncapacidades = 0

            With ColConceptos

                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                            fecha_inicio_periodo = PERIODO.FechaCorteInicial
                            fecha_fin_periodo = PERIODO.FechaCorteFinal
                        Else
                            fecha_inicio_periodo = PERIODO.FechaInicial
                            fecha_fin_periodo = PERIODO.FechaFinal
                        End If

                        If (TRABAJADOR.FechaUltimoMov >= fecha_inicio_periodo And TRABAJADOR.FechaUltimoMov <= fecha_fin_periodo) Then
                            fecha_inicio_periodo = TRABAJADOR.FechaUltimoMov
                        End If

                        sql = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (FECHA>=#" + Format(fecha_inicio_periodo, "MM/dd/yyyy") + "# and FECHA<=#" + Format(fecha_fin_periodo, "MM/dd/yyyy") + "#) and (clasificacion ='T')"

                        filas = MOD_TABLAS.gdtINCAPACIDADES.Select(sql)
                        contadorIncapacidades = filas.Length

                        If (TRABAJADOR.ClaveTipoNomina.Trim = "1" And contadorIncapacidades > 6) Then contadorIncapacidades = 6

                        .Item("DIAST").Cap1 = contadorIncapacidades
                        .Item("DIAST").Total = contadorIncapacidades

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences, DIASF, from MOD_TABLAS.gdtFALTAS when PagoVigencia is "NO".
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fecha_inicio_periodo As Date
        Dim fecha_fin_periodo As Date
        Dim contadorFaltasInjustificada As Integer
        Dim filas As DataRow()
        Dim sql As String
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            ColConceptos = mCONCEPTOS
            PERIODO = mPERIODO
            contadorFaltasInjustificada = 0

            With ColConceptos

                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' The window follows TipoCorteAusentismo, not the incapacity setting.
                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            fecha_inicio_periodo = PERIODO.FechaCorteInicial
                            fecha_fin_periodo = PERIODO.FechaCorteFinal
                        Else
                            fecha_inicio_periodo = PERIODO.FechaInicial
                            fecha_fin_periodo = PERIODO.FechaFinal
                        End If

                        If (TRABAJADOR.FechaUltimoMov >= fecha_inicio_periodo And TRABAJADOR.FechaUltimoMov <= fecha_fin_periodo) Then
                            fecha_inicio_periodo = TRABAJADOR.FechaUltimoMov
                        End If

                        ' Every row for the worker in range counts, with no filter on type.
                        sql = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fha194>=#" + Format(fecha_inicio_periodo, "MM/dd/yyyy") + "# and fha194<=#" + Format(fecha_fin_periodo, "MM/dd/yyyy") + "#)"

                        filas = MOD_TABLAS.gdtFALTAS.Select(sql)
                        contadorFaltasInjustificada = filas.Length

                        ' A ClaveTipoNomina of "1" caps the count at 6.
                        If (TRABAJADOR.ClaveTipoNomina.Trim = "1" And contadorFaltasInjustificada > 6) Then contadorFaltasInjustificada = 6

                        .Item("DIASF").Cap1 = contadorFaltasInjustificada
                        .Item("DIASF").Total = contadorFaltasInjustificada

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG with a rule for month-end periods under PagoConfianza.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim diasCalculo As Integer = 0
        Dim lngEjercicio As Integer
        Dim lngMes As Integer
        Dim lngMesAcumula As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS

                ' Any non-zero Cap1 is taken even when the concept is not marked captured.
                If (.Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    ' With PagoConfianza, a worker not of type "SA" in a month-end period of at
                    ' least 15 days who worked more than 15 days gets 15 − DVAC. Example: 16
                    ' worked and DVAC 2 give 13. Every other case gives DiasTrabajados − DVAC.
                    If gPARAMS02.PagoConfianza Then
                        If Not (TRABAJADOR.TipoTrabajador.Trim = "SA") And PERIODO.IsMesFin Then
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence days into DAUS and subtracts them from DVIG in place.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim sql As String

        Dim fecha_corte_final As Date
        Dim fecha_ini_nom As Date

        Dim mes As Integer
        Dim año As Integer
        Dim dias As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim DiasAusentimos As DataTable
        Dim Filas As DataRow()

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            mes = PERIODO.FechaCorteFinal.Month.ToString
            año = PERIODO.FechaCorteFinal.Year.ToString

            mes = mes - 1

            If mes <= 0 Then
                mes = 12
                año = año - 1
            End If


            fecha_ini_nom = New Date(año, mes, 23)

            fecha_corte_final = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)

            DiasAusentimos = TRABAJADOR.GetAusentismos


            'todas las filas
            If Not (DiasAusentimos Is Nothing) Then
                ' One day per row of types F, I, O, P, R, S or PE in the cut-off window. A Nothing
                ' table leaves dias at 0.
                sql = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " + _
                        "(fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " + _
                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Filas = DiasAusentimos.Select(sql)
                dias = Filas.Length
            End If


            With mCONCEPTOS

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = dias


                ' DVIG is reduced in place, so each call subtracts again. It has a floor of zero.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0.0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds the net pay to whole units and moves the difference into REDO.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is PERC − DEDU, rounded with Math.Round, which rounds midpoints to even.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim dblTOTA As Double = System.Math.Round(.Item("TOTA").Total, 0)

                Dim dblRedondeo As Double
                ' Example: 1234.56 rounds to 1235, so REDO is −0.44.
                dblRedondeo = .Item("TOTA").Total - dblTOTA
                dblRedondeo = System.Math.Round(dblRedondeo, 2)

                .Item("REDO").Total = dblRedondeo
                .Item("TOTA").Total = dblTOTA

                ' Adding REDO to DEDU keeps PERC − DEDU equal to the rounded TOTA. In the example
                ' DEDU drops by 0.44.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits indemnities 32, 32A and 33 into exempt and taxable parts against a single ceiling. It
    ''' must run after all three are computed, and it overwrites the Exento and Gravado that
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_ set.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lngAños As Integer
            Dim dblSalarioMinimo As Double
            Dim dblSalario90 As Double
            Dim dblIndemnizacion As Double

            ' Years of service are rounded with Math.Round, which rounds midpoints to even; 4.5
            ' gives 4.
            lngAños = Math.Round(mTRABAJADOR.Antiguedad, 0)

            dblSalarioMinimo = gPARAMS02.SalarioMinimoDf
            ' The ceiling is SalarioMinimoDf × 90 × years. Example: 200 × 90 × 5 = 90000. Zero
            ' years give a ceiling of zero.
            dblSalario90 = dblSalarioMinimo * 90 * lngAños

            dblIndemnizacion = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            Dim dblIndemnizacion32 As Double
            Dim dblIndemnizacion32A As Double
            Dim dblIndemnizacion33 As Double
            Dim dbl32 As Double
            Dim dbl32A As Double
            Dim dbl33 As Double

            dblIndemnizacion32 = mCONCEPTOS.Item("32").Total
            dblIndemnizacion32A = mCONCEPTOS.Item("32A").Total
            dblIndemnizacion33 = mCONCEPTOS.Item("33").Total

            dbl32 = 0.0
            dbl32A = 0.0
            dbl33 = 0.0

            ' If the sum fits, all three are exempt. Otherwise the ceiling is filled in the order
            ' 32, 32A, 33.
            If dblIndemnizacion > 0 Then
                If dblIndemnizacion <= dblSalario90 Then
                    dbl32 = dblIndemnizacion32
                    dbl32A = dblIndemnizacion32A
                    dbl33 = dblIndemnizacion33
                Else
                    ' Example: ceiling 90000 with 32 = 60000, 32A = 20000 and 33 = 30000. The
                    ' first two are fully exempt, and 33 gets 10000 exempt and 20000 taxable. Once
                    ' an earlier concept uses the whole ceiling, the later ones get zero.
                    If dblIndemnizacion32 >= dblSalario90 Then
                        dbl32 = dblSalario90
                    Else
                        dbl32 = dblIndemnizacion32
                        If dblIndemnizacion32A >= dblSalario90 - dbl32 Then
                            dbl32A = dblSalario90 - dbl32
                        Else
                            dbl32A = dblIndemnizacion32A
                            If dblIndemnizacion33 >= dblSalario90 - dbl32 - dbl32A Then
                                dbl33 = dblSalario90 - dbl32 - dbl32A
                            Else
                                dbl33 = dblIndemnizacion33
                            End If
                        End If
                    End If
                End If
            Else
                dbl32 = 0.0
                dbl32A = 0.0
                dbl33 = 0.0
            End If

            ' EX32, EX32A and EX33 are set here; nothing in this routine adds them to EXEN.
            mCONCEPTOS.Item("EX32").Total = dbl32
            mCONCEPTOS.Item("EX32A").Total = dbl32A
            mCONCEPTOS.Item("EX33").Total = dbl33

            mCONCEPTOS.Item("32").Exento = dbl32
            mCONCEPTOS.Item("32A").Exento = dbl32A
            mCONCEPTOS.Item("33").Exento = dbl33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs every step of a settlement on the shared collections. Each called routine traps its own
    ''' errors, so a failing step shows a message and the sequence goes on.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Calls go through Me, so Overridable routines such as the DINCAP, DIASM, DIAST and
            ' DIASF counters use any override in a derived class.
            Dim velnotro_fin As CLS_VELNOTRO_fin

            velnotro_fin = Me

            ' The absence and incapacity counters run first because DAUS, DVIG and DNOM read their
            ' totals.
            velnotro_fin.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG, then DNOM, which may read DVIG when DVIG is captured.
            velnotro_fin.c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SEPD is computed only for "SEMANAL" periods, and only after DVIG and DNOM.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                velnotro_fin.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The earnings routines start here and read the day totals set above.
            velnotro_fin.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            velnotro_fin.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Horas Extras FIN
            velnotro_fin.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            ' p_10_HORAS_EXTRAS_FIN runs just before this and leaves overtime shares in PGR1 and
            ' EXEN.
            velnotro_fin.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            velnotro_fin.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_ because it
            ' fills DVAC and concept 21's Cap1 and capture flag.
            velnotro_fin.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            velnotro_fin.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            velnotro_fin.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The bonus adds its taxable part to PGR2.
            velnotro_fin.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            velnotro_fin.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            velnotro_fin.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            velnotro_fin.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exemption split needs the final totals of 32, 32A and 33, so it comes after all
            ' of them.
            velnotro_fin.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            velnotro_fin.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            velnotro_fin.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            velnotro_fin.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ overwrites 40B's total after
            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B to PGR1.
            velnotro_fin.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed here with "F" before p_44 and p_44A, which both read its
            ' total.
            velnotro_fin.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            velnotro_fin.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Liquidacion de fondo de ahorro
            velnotro_fin.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Worker share, then company share: EX44 is assigned by the first and added to by the
            ' second.
            velnotro_fin.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            velnotro_fin.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            velnotro_fin.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            velnotro_fin.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Percentages are applied before PERC, EXEN and PGR1 are totalled for the first time.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'Aplica si hay saldo suficiente en cada percepcion

            velnotro_fin.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Balances and deductions are applied before the tax step, which reads PGR1.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F") 'Aplica si hay saldo suficiente en sueldos netos o deducciones


            ' A value of 1 or 3 uses d_51_ISPT_ProyectaSUBSMen_FIN and 2 uses d_51_ISPT_Proyecta.
            ' Any other value computes no tax in this step.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    velnotro_fin.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    velnotro_fin.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    velnotro_fin.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            velnotro_fin.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            velnotro_fin.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            velnotro_fin.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            velnotro_fin.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            velnotro_fin.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Credit 56 runs only when DVIG is positive. d_66_SEGURO_VIVIENDA_FIN_ below has the
            ' same gate and also needs 56's total.
            If (mCONCEPTOS.Item("DVIG").Total > 0) Then
                velnotro_fin.d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            velnotro_fin.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            velnotro_fin.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            velnotro_fin.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            velnotro_fin.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If (mCONCEPTOS.Item("DVIG").Total > 0) Then
                velnotro_fin.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If


            velnotro_fin.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Provisions are computed after all deductions.
            velnotro_fin.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is totalled again and then DEDU, so the check and the net use the final concept
            ' values.
            velnotro_fin.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            velnotro_fin.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            velnotro_fin = Nothing
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try

    End Sub
#End Region
End Class
