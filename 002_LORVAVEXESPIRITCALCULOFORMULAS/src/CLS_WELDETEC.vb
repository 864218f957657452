' Computes payroll perceptions for one worker in one period. Each routine reads captured values
' (Capturado, Cap1, Cap2, Cap3) or worker and period data, then writes Total, Exento and Gravado
' back onto entries of the concept collection, looked up by code. Most routines also add their
' result into the running PGR1 entry, so the order and number of calls decide that sum. The
' overtime routine p_10 first merges the time-extra records. It then splits the hours into a
' double-rate block of up to 18 hours and a triple-rate remainder, and passes them, along with
' holiday and rest days, to private helpers; each helper returns an array of total, exempt and
' remaining amounts. On an exception a message box is shown and the routine ends without
' rethrowing, keeping whatever entries it had already written.
Imports System.Windows.Forms
Imports Minetra
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

#Region " PROCESOS "

#Region " 01 "

    '01 Sueldo
    Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the innermost With (mCONCEPTOS) supplies the leading-dot members below, so
            ' worker and period fields are written with their full names. The result lives only in
            ' the collection, because no return value is ever set.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' When captured, Cap1 is read as a day count and Cap2 as a ready amount,
                        ' and Cap1 wins when both are set. Example: Cap1 = 15 with SueldoDiario
                        ' 300 sets DVIG to 15 and Total to 4500.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' Overwrites DVIG with the captured days, so any later read of
                                ' DVIG sees the captured count.
                                .Item("DVIG").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap2 is taken as the whole amount, with no multiplication by the
                                ' daily wage. When both captures are zero, the total is zero.
                                If .Item("01").Cap2 <> 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                Else
                                    .Item("01").Total = 0
                                End If
                            End If


                        Else

                            ' Records in Cap1 the day count actually used, taken from DVIG, so it
                            ' is visible even when nothing was captured.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' With a move in the period, the days are split: DiasMovimiento days
                            ' are paid at the current daily wage and the rest of DVIG at
                            ' SalarioAnterior.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then  'Casos de movimientos en el periodo actual, alta,baja,reingreso o cambio de salario
                                Dim Mon01 As Double = (mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento)
                                ' Example: DVIG 15, DiasMovimiento 5, SueldoDiario 300 and
                                ' SalarioAnterior 250 give 1500 + 2500 = 4000. If DiasMovimiento
                                ' exceeds DVIG, this second term turns negative.
                                Dim Mon02 As Double = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento))

                                .Item("01").Total = (Mon01 + Mon02)
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * (.Item("DVIG").Total)
                            End If

                        End If
                        ' No exempt part is computed, so the whole salary is taxable.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                        ' PGR1 is only ever added to, so its starting value carries into the sum
                        ' and a second call adds the salary again.
                        With .Item("PGR1")
                            .Total += mCONCEPTOS.Item("01").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' After the message the routine simply ends, and the entries already written keep
            ' their values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 02P "

    '02P Permiso de paternidad
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' A captured Cap1 is the amount itself, not a day count as in concept 01. Without a
            ' capture, the days come from DPXP and are paid at SueldoDiario; for example, 5 days
            ' at 300 gives 1500.
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 keeps the day count used so it can be seen next to the result.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                ' The amount stays fully taxable and, unlike most routines in this file, is not
                ' added to PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 03 "

    Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3, and Capturado is
                ' not checked. With all three at zero, Total keeps its previous value, and that
                ' value is still added to PGR1.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("03").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 04 "

    ''' <summary>
    ''' Only captured quantities are paid: Total becomes Cap1 times gPARAMS02.CuartosExtras, so 3
    ''' with a factor of 100 gives 300. Without a capture, or with Cap1 at zero, Total is left
    ''' unchanged and still summed into PGR1.
    ''' </summary>
    Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("04").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 04A "

    ''' <summary>
    ''' A captured Cap1 is copied as the amount. When nothing is captured, the previous Total is
    ''' kept and is still added to PGR1.
    ''' </summary>
    Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If

                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("04A").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 05 "

    'Dias pendientes
    Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured nonzero DPEND Cap1 sets the pending days directly. A captured zero
                ' leaves both DPEND and 05 untouched.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Automatic pending days apply only when the worker had no perceptions in the
                    ' previous period and the last move was an A or R move dated inside that
                    ' previous period. And and Or here evaluate every operand.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts calendar days from the move to the
                            ' start of this period. For example, a move on the 10th and a period
                            ' starting on the 16th gives 6 days, which are paid at SueldoDiario.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' When neither path fires, 05 keeps its earlier Total, which still flows into
                ' PGR1.
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("05").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 03 "

    ''' <summary>
    ''' Has the same body as p_03_BONIFICACION_ANUAL_ and writes the same 03 entry, so when both
    ''' run, the 03 Total is added to PGR1 once per call.
    ''' </summary>
    Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("03").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 10 "

    'Horas extras
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection the routine returns before any reset, so 10, 11, EX10 and
        ' BIMS keep their previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                ' Clears the overtime entries before posting. Cap11 saves a captured triple-hour
                ' count first, because later it is used instead of the computed remainder. Entries
                ' 17, 18, EX17, EX18 and EXEN are not cleared here and are added to below.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                Dim Cap11 As Double = .Item("11").Cap1
                .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                '----------------------------------
                Dim TiempoExtra As New CLS_TIEMPoEXTRA
                Dim PrimerRegistro As Boolean = True

                ' Merges every record into one aggregate by summing the hour and day counts.
                ' ClavePeriodo and Semana end up holding the last record's values.
                For Each Horas_ As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With Horas_
                        '--------------------------------
                        TiempoExtra.DescansoActuales += .DescansoActuales
                        TiempoExtra.DescansoAnteriores += .DescansoAnteriores
                        TiempoExtra.DescansoTotal += .DescansoTotal
                        '----------------------
                        TiempoExtra.FestivoActual += .FestivoActual
                        TiempoExtra.FestivoAnteriores += .FestivoAnteriores
                        TiempoExtra.FestivoTotal += .FestivoTotal
                        '----------------------
                        TiempoExtra.HorasExtraActuales += .HorasExtraActuales
                        TiempoExtra.HorasExtraAnteriores += .HorasExtraAnteriores
                        TiempoExtra.HorasExtraTotales += .HorasExtraTotales
                        TiempoExtra.ClavePeriodo = .ClavePeriodo

                        ' Counts changes of Semana between consecutive records. Each record is
                        ' compared with the Semana left by the one before it; the first record is
                        ' not a change. The count feeds CalculoVeces.
                        TiempoExtra.Total += IIf(Not PrimerRegistro AndAlso TiempoExtra.Semana <> .Semana, 1, 0)
                        TiempoExtra.Semana = .Semana
                        PrimerRegistro = False

                    End With
                Next
                '----------------------------------
                '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                Dim MontoEnt As Double = 0
                Dim Horas As Double
                ' Hours above this limit go to the triple-rate concept 11, and hours up to it go
                ' to the double-rate concept 10.
                Dim LimiteExentos As Integer = 18
                ' Gives one exemption block when all records share a Semana and two when at least
                ' one change was counted. The value is passed as nExentos and scales the exempt
                ' cap.
                Dim CalculoVeces As Double = IIf(TiempoExtra.Total > 0, 2, 1)
                '+++++++++++++++++++
                Dim HrsEnt As Double
                Dim MontoNoEnt As Double
                '+++++++++++++++++++
                Dim MONTONoExentos As Double
                Dim HrsNoEXENTAS As Double
                Dim GRAVADONoExentos As Double
                '+++++++++++++++++++
                Dim montos() As Double
                Dim Montos2() As Double
                Dim nmontos() As Double
                Dim d_montos() As Double
                '+++++++++++++++++++
                TiempoExtra.Total = 0
                ' IsSemanaTrunca chooses between the current-period counts (HorasExtraActuales,
                ' FestivoActual, DescansoActuales) and the previous-period counts ending in
                ' Anteriores.
                If Not TiempoExtra.IsSemanaTrunca Then

                    ' Example: 22 current hours post 18 at double rate and 4 at triple rate, and a
                    ' nonzero Cap11 replaces those 4.
                    If TiempoExtra.HorasExtraActuales > LimiteExentos Then
                        Horas = LimiteExentos

                        ' The returned array holds the full amount at index 0, the exempt part at
                        ' 1 and the rest at 2. Only the rest goes to PGR1, while the exempt part
                        ' goes to EX10 and to Exento.
                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CalculoVeces)

                        .Item("10").Cap1 += Horas
                        .Item("10").Total += montos(0)
                        .Item("EX10").Total += montos(1)
                        .Item("PGR1").Total += montos(2)

                        ' Exento is added to rather than assigned, so it includes whatever 10 held
                        ' before, even though Total was zeroed above.
                        .Item("10").Exento += montos(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Horas = TiempoExtra.HorasExtraActuales - LimiteExentos
                        If Cap11 <> 0 Then
                            Horas = Cap11
                        End If

                        ' The triple-rate helper leaves index 1 at zero, so 11 carries no exempt
                        ' part and its whole amount, found at index 2, goes to PGR1.
                        Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        .Item("11").Cap1 += Horas
                        .Item("11").Total += Montos2(0)
                        .Item("PGR1").Total += Montos2(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' At or below 18 hours everything is paid at double rate, and triple hours
                        ' are paid only when a Cap11 was captured.
                        Horas = TiempoExtra.HorasExtraActuales

                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CalculoVeces)

                        .Item("10").Cap1 += Horas
                        .Item("10").Total += montos(0)
                        .Item("EX10").Total += montos(1)
                        .Item("PGR1").Total += montos(2)

                        .Item("10").Exento += montos(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        If Cap11 <> 0 Then

                            Horas = Cap11

                            Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 += Horas
                            .Item("11").Total += Montos2(0)
                            .Item("PGR1").Total += Montos2(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        End If

                    End If

                    'FESTIVOS

                    If .Item("17").Cap2 <> 0 Then
                        ' A nonzero Cap2 on 17 fixes the holiday amount. The helper still runs on
                        ' FestivoActual, so the exempt and PGR1 parts posted come from the
                        ' computed pay rather than from Cap2.
                        Horas = TiempoExtra.FestivoActual
                        ' montos(1), the double-hour exempt amount, is passed as the prior amount.
                        ' SUB_FESTIVO_ replaces the CalculoVeces count with its own day count.
                        nmontos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, montos(1), CalculoVeces)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += nmontos(1)
                        .Item("PGR1").Total += nmontos(2)
                        .Item("17").Exento += nmontos(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else
                        Horas = TiempoExtra.FestivoActual

                        nmontos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, montos(1), CalculoVeces)
                        .Item("17").Cap1 += Horas
                        .Item("17").Total += nmontos(0)
                        .Item("EX17").Total += nmontos(1)
                        .Item("PGR1").Total += nmontos(2)
                        .Item("17").Exento += nmontos(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If

                    'DESCANSO
                    Horas = TiempoExtra.DescansoActuales
                    ' The prior amount passed here is the sum of the double-hour and holiday
                    ' exempt parts.
                    d_montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, montos(1) + nmontos(1), CalculoVeces)

                    ' Rest days are posted with += onto 18, which is not cleared at the start of
                    ' the routine.
                    .Item("18").Cap1 += Horas
                    .Item("18").Total += d_montos(0)
                    .Item("EX18").Total += d_montos(1)
                    .Item("PGR1").Total += d_montos(2)
                    .Item("18").Exento += d_montos(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    '--------------------------------------------------------

                Else
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    '--------------------------------------------------------
                    If TiempoExtra.HorasExtraAnteriores > LimiteExentos Then
                        ' This branch repeats the split on previous-period hours and calls each
                        ' helper twice. The first result is kept in MontoEnt, HrsEnt and
                        ' MontoNoEnt, its exempt part is passed to the second call, and the second
                        ' call's array is the one posted.
                        Horas = LimiteExentos

                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CalculoVeces)
                        MontoEnt = montos(0)
                        HrsEnt = montos(1)
                        MontoNoEnt = montos(2)
                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, HrsEnt, CalculoVeces)

                        .Item("10").Cap1 += Horas
                        .Item("10").Total += montos(0)
                        .Item("EX10").Total += montos(1)
                        .Item("PGR1").Total += montos(2)

                        Horas = TiempoExtra.HorasExtraAnteriores - LimiteExentos

                        Montos2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        MONTONoExentos = Montos2(0)
                        HrsNoEXENTAS = Montos2(1)
                        GRAVADONoExentos = Montos2(2)
                        ' Here 11 receives only hours and Total. Nothing from Montos2 is added to
                        ' PGR1 in this branch, and Cap11 is not consulted.
                        .Item("11").Cap1 += Horas
                        .Item("11").Total += Montos2(0)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        Horas = TiempoExtra.HorasExtraAnteriores
                        '--------------------------------------------------------
                        '----------------------------------------------
                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CalculoVeces)
                        MontoEnt = montos(0)
                        HrsEnt = montos(1)
                        MontoNoEnt = montos(2)
                        '----------------------------------------------
                        montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, HrsEnt, CalculoVeces)

                        .Item("10").Cap1 += Horas
                        .Item("10").Total += montos(0)
                        .Item("EX10").Total += montos(1)
                        .Item("PGR1").Total += montos(2)

                    End If

                    ' With a fixed holiday amount, nmontos is re-dimensioned to four zeros, so the
                    ' rest-day call below reads a zero holiday exempt part.
                    If .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                        ReDim nmontos(3)
                    Else
                        ' For holidays, the second call receives MontoEnt, the first call's full
                        ' amount, rather than its exempt part.
                        Horas = TiempoExtra.FestivoAnteriores

                        nmontos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, montos(1), CalculoVeces)
                        MontoEnt = nmontos(0)
                        HrsEnt = nmontos(1)
                        MontoNoEnt = nmontos(2)
                        '----------------------------------------------
                        nmontos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, MontoEnt, CalculoVeces)
                        .Item("17").Cap1 += Horas
                        .Item("17").Total += nmontos(0)
                        .Item("EX17").Total += nmontos(1)
                        .Item("PGR1").Total += nmontos(2)

                    End If

                    Horas = TiempoExtra.DescansoAnteriores
                    ' As with holidays, the second rest-day call receives the first call's full
                    ' amount (MontoEnt).
                    d_montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, montos(1) + nmontos(1), CalculoVeces)
                    MontoEnt = d_montos(0)
                    HrsEnt = d_montos(1)
                    MontoNoEnt = d_montos(2)
                    '----------------------------------------------
                    d_montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, MontoEnt, CalculoVeces)
                    '----------------------------------------------


                    .Item("18").Cap1 += Horas
                    ' In this branch only Cap1, Total, the EX entries and PGR1 are posted, so
                    ' Exento and Gravado of 10, 17 and 18 stay as they were.
                    .Item("18").Total += d_montos(0)
                    .Item("EX18").Total += d_montos(1)
                    .Item("PGR1").Total += d_montos(2)

                End If

                '&&&&&&&&&&&&&&&&&&&&&&&&&&&&7
                .Item("EXEN").Total += .Item("EX10").Total
                ' EXEN gathers the exempt totals of the three overtime concepts with +=. Because
                ' EX17 and EX18 are not cleared in this routine, a rerun adds their earlier
                ' amounts again.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            ' A helper that failed returns Nothing, so indexing its array raises an exception that
            ' lands here, and the remaining posts are skipped.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Horas at three times the hourly rate, SueldoDiario / 8. Example: SueldoDiario 400 and 4
    ''' hours give 50 * 3 * 4 = 600 in both index 0 and index 2, with index 1 left at 0. Zero or
    ''' negative hours return four zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim r(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    r(0) = (.SueldoDiario / 8) * 3 * Horas
                    r(2) = r(0)
                    r(2) = r(0)
                End If
            End With
            Return r
        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Horas at twice the hourly rate and splits the amount into an exempt part (index 1) and
    ''' a remaining part (index 2). A worker earning no more than the minimum gets the whole amount
    ''' exempt and nothing in index 2. Otherwise half the amount is exempt, capped at SalarioMinimo
    ''' * 5 * nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim r(3) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        ' GetSalarioMinimo_ supplies the minimum daily wage used both for the
                        ' comparison and for the cap.
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' nExentos is an Integer parameter, so CalculoVeces arrives as 1 or 2.
                        Dim SalarioMaxExento As Double = SalarioMinimo * 5 * nExentos

                        '=================================================================
                        r(0) = (.SueldoDiario / 8) * 2 * Horas

                        If .SueldoDiario <= SalarioMinimo Then
                            r(1) = r(0)
                        Else
                            ' Example: SueldoDiario 400, a minimum of 200 and nExentos 1 give a
                            ' cap of 1000. Nine hours pay 900, half is 450, so 450 is exempt and
                            ' 450 remains. At 18 hours with SueldoDiario 800, the pay is 3600;
                            ' half is 1800, which exceeds 1000, so 1000 is exempt and 2600
                            ' remains.
                            If (r(0) / 2) <= (SalarioMaxExento) Then
                                r(1) = (r(0) / 2)
                                r(2) = (r(0) / 2)
                            Else
                                r(1) = (SalarioMaxExento)
                                r(2) = (r(0) - SalarioMaxExento)
                            End If
                        End If
                        '=================================================================

                    End If
                    Return r
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split as the double-hour helper, but counts days: the amount is SueldoDiario *
    ''' 2 * Dias, so 1.5 days at 400 gives 1200. With a minimum of 200 and nExentos 2 the cap is
    ''' 2000, so half the amount, 600, is exempt and 600 remains.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim r(3) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim SalarioMaxExento As Double = SalarioMinimo * 5 * nExentos

                        '=================================================================
                        r(0) = (.SueldoDiario) * 2 * Dias

                        If .SueldoDiario <= SalarioMinimo Then
                            r(1) = r(0)
                        Else
                            If (r(0) / 2) <= (SalarioMaxExento) Then
                                r(1) = (r(0) / 2)
                                r(2) = (r(0) / 2)
                            Else
                                r(1) = (SalarioMaxExento)
                                r(2) = (r(0) - SalarioMaxExento)
                            End If
                        End If
                        '=================================================================

                    End If
                    Return r
                End With
            End With

        Catch ex As Exception
            ' On an exception the caller gets Nothing and fails when it indexes the result.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same double-day pay and split as the rest-day helper, except that the exempt cap
    ''' counts holiday days rounded up instead of using the nExentos passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim r(3) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up to whole days: 2.5 gives 3 and 2 stays 2. With a minimum
                        ' of 200, the cap is then 200 * 5 * 3 = 3000.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim SalarioMaxExento As Double = SalarioMinimo * 5 * nExentos

                        '=================================================================
                        r(0) = (.SueldoDiario) * 2 * Dias

                        If .SueldoDiario <= SalarioMinimo Then
                            r(1) = r(0)
                        Else
                            If (r(0) / 2) <= (SalarioMaxExento) Then
                                r(1) = (r(0) / 2)
                                r(2) = (r(0) / 2)
                            Else
                                r(1) = (SalarioMaxExento)
                                r(2) = (r(0) - SalarioMaxExento)
                            End If
                        End If
                        '=================================================================

                    End If
                    Return r
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 12 "

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, without checking Capturado.
    ''' With all three at zero, the old Total remains and is summed into PGR1.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("12").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 13 "

    '13 Gratificaciones
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike concepts 03 and 12, this one is gated by Capturado: without a capture, Total is
        ' reset to zero, while a capture with all three values at zero keeps the prior Total.
        Try
            With mCONCEPTOS
                If .Item("13").Capturado Then
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1
                    ElseIf .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    ElseIf .Item("13").Cap3 <> 0 Then
                        .Item("13").Total = .Item("13").Cap3
                    End If
                Else
                    .Item("13").Total = 0
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("13").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 13A "

    ''' <summary>
    ''' Follows the same Cap1, Cap2, Cap3 priority as concept 12 with no Capturado check, and the
    ''' full amount is taxable.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("13A").Total
                End With
                'CONCEPTOS EXCENTOS
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
