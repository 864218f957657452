' Computes payroll concepts for one worker in one period by reading and writing entries of a
' concept collection keyed by code. Each entry carries captured inputs (Capturado, Cap1), a Total,
' and an exempt/taxable split (Exento, Gravado). Several methods also add into accumulator entries
' PGR1, PGR2 and EXEN, so the order and number of calls in a pass matters; p_08A_CompensacionCCT
' reads concept 31, which therefore has to be computed first. The overtime method groups time
' records by week, splits hours into double and triple, and prices them through private helpers.
' Those helpers return Double arrays of pay, exempt part, excess and a running accumulator, and
' the method draws the exempt parts from a per-week cap. Exceptions are caught and shown in a
' message box instead of being propagated.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills pending-days pay (05) by priority: captured days in DPEND, else a captured amount in
    ''' 05, else, only when Operacion is "N", the days between the worker's last movement or hire
    ''' date and the start of this period. Example: 4 pending days with SueldoDiario 250 gives
    ''' 05.Total 1000, and 05.Cap1 holds the 4 days.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so any path that sets nothing leaves them at 0
                ' instead of carrying earlier values.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 of 0 skips every other source, so both totals
                    ' stay 0.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' In this branch Cap1 is a money amount, not a day count, and is used
                            ' as the total directly.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Any Operacion other than "N" after trimming leaves the automatic
                        ' calculation out and both totals at 0.
                        If Operacion.Trim = "N" Then
                            ' VB And/Or evaluate both operands. This branch needs no earnings in
                            ' the previous period and a last movement of "A" or "R". The Else
                            ' below also runs when PercPeriodoAnt is nonzero, but its own
                            ' PercPeriodoAnt test then fails, so nothing is computed.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' Whole-day difference from the movement date to the period
                                    ' start. Example: a movement 6 days before FechaInicial gives
                                    ' 6. A start date before the movement gives a negative count,
                                    ' which the next line clamps to 0.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, CDate(mTRABAJADOR.FechaUltimoMov), CDate(mPERIODO.FechaInicial))
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' With a blank last movement, the hire date takes the movement
                                ' date's place under the same previous-period window.
                                If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, CDate(mTRABAJADOR.FechaIngreso), CDate(mPERIODO.FechaInicial))
                                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Concept 05 is fully taxable on every path: Exento is forced to 0, so Gravado
                ' equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is not rethrown; the concepts keep whatever values were written before the
            ' failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total keeps the value it had on entry. The whole
    ''' total is then exempt and Gravado is 0.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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
    ''' A captured Cap1 replaces Total, which is then added to PGR1 and treated as fully taxable.
    ''' PGR1 is only added to here, so calling this twice in one pass counts the amount twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same flow as p_07_CompensacionRET applied to concept 08: captured value, added into PGR1,
    ''' fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' When 08A is not captured, it tops up concept 31 to a reference of 16 daily base amounts. The
    ''' base is UMA or the minimum wage, chosen by the concept's AplicaUma flag.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' Runs on every call, including when the captured value is used.
                mTRABAJADOR.LoadKardexBasico()
                Dim vRef_Mensual As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim Base_Imp As Double ' Salario Diario
                    ' Only the exact text "SI" selects the UMA; any other value uses
                    ' SalarioMinimoDf.
                    Base_Imp = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a daily base of 100 gives a monthly reference of 1600.
                    vRef_Mensual = (Base_Imp * 16)
                    ' A zero total in concept 31 leaves 08A at 0 from the reset above. Otherwise,
                    ' with 31 at 1200 and reference 1600, 08A becomes 400.
                    If .Item("31").Total = 0 Then
                    Else
                        .Item("08A").Total = vRef_Mensual - .Item("31").Total
                    End If
                End If
                '--------------------------------------------------'
                .Item("PGR2").Total += .Item("08A").Total
                ' Before this line the 08A total, captured or derived, has been added to PGR2; the
                ' concept itself is fully taxable.
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime (10 double, 11 triple), holiday work (17), rest-day work (18) and fixed
    ''' overtime (10C) for one worker. Time records are first merged per week. For each week it
    ''' splits hours, calls the pricing helpers and moves their exempt parts into the EX
    ''' accumulators until the week's exempt cap is used up. At the end it rolls EX10, EX17 and EX18
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' With no time collection, nothing is reset or written.
            If mCONCEPTOSHrs Is Nothing Then
            Else
                With mPERIODO
                    With mCONCEPTOS
                        Dim vTms As CLS_TIEMPoEXTRA
                        Dim vTmsSemana As CLS_TIEMPoEXTRA = Nothing
                        Dim Aux_HoraExtra As New CLS_TIEMPoEXTRA_COLLECTION

                        Dim vAux As Double
                        Dim nExentos As Integer
                        Dim Horas_Exentas As Double
                        Dim reg As Integer = 0

                        ' Only these three totals are zeroed. Cap1, Exento and the totals of 17,
                        ' 18, 10C, EX17 and EX18 are only added to below.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim Acum_SubTQ As Double = 0
                        Dim ReftQna As Integer = 0
                        Dim Ref_Acum_SubTQ As Double = 0
                        ' First pass: sums each record's rest-day, holiday and overtime counts
                        ' into one aggregate per week. reg ends as the number of records.
                        For Each vTms In mCONCEPTOSHrs
                            reg = reg + 1

                            ' Records are merged only while consecutive records share a week. A
                            ' week's key is its number as text, and the lookup reuses the
                            ' aggregate stored under that key.
                            If (vTms.Semana <> ReftQna) Then
                                vTmsSemana = New CLS_TIEMPoEXTRA
                                vTmsSemana.ClaveConcepto = vTms.Semana.ToString
                            Else
                                vTmsSemana = Aux_HoraExtra(vTms.Semana.ToString)
                            End If

                            vTmsSemana.DescansoActuales += vTms.DescansoActuales
                            vTmsSemana.DescansoAnteriores += vTms.DescansoAnteriores
                            vTmsSemana.DescansoTotal += vTms.DescansoTotal

                            vTmsSemana.FestivoActual += vTms.FestivoActual
                            vTmsSemana.FestivoAnteriores += vTms.FestivoAnteriores
                            vTmsSemana.FestivoTotal += vTms.FestivoTotal

                            vTmsSemana.HorasExtraActuales += vTms.HorasExtraActuales
                            vTmsSemana.HorasExtraAnteriores += vTms.HorasExtraAnteriores
                            vTmsSemana.HorasExtraTotales += vTms.HorasExtraTotales
                            vTmsSemana.HorasExtra_fijas += vTms.HorasExtra_fijas

                            vTmsSemana.ClavePeriodo = vTms.ClavePeriodo
                            vTmsSemana.Semana = vTms.Semana
                            Aux_HoraExtra.Add(vTmsSemana)
                            ReftQna = vTms.Semana
                        Next

                        Dim Ref_Ex_UMA As Double
                        Dim Tmp_nExt As Integer

                        ReftQna = 0
                        ' One base, chosen by concept 10's Exento_UMA flag, sizes the exempt cap
                        ' that every concept below shares.
                        Ref_Ex_UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each vTms In Aux_HoraExtra

                            Tmp_nExt = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is money, not hours. Example: base 100 in a period whose
                            ' Categoria starts with "Q" gives 1000; other categories give 500. It
                            ' is recomputed for each aggregated week.
                            Horas_Exentas = (Ref_Ex_UMA * Tmp_nExt)

                            ' The running exempt accumulator restarts when the week changes.
                            If vTms.Semana <> ReftQna Then

                                Acum_SubTQ = 0
                            End If
                            Ref_Acum_SubTQ = reg
                            nExentos = 36

                            ' The first 36 hours are paid double and the rest triple. Example: 40
                            ' hours gives 36 double and 4 triple; 20 hours gives 20 double and 0
                            ' triple.
                            vTms.HorasExtraDobles += IIf(vTms.HorasExtraActuales >= nExentos, nExentos, vTms.HorasExtraActuales)
                            vTms.HorasExtraTriples += IIf(vTms.HorasExtraActuales >= nExentos, vTms.HorasExtraActuales - nExentos, 0)

                            If vTmsSemana.IsSemanaTrunca Then
                            Else
                                ' The returned array holds pay at index 0, exempt part at 1,
                                ' excess at 2 and accumulator at 3.
                                Dim Datos_Pago_Hr_Dob() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR _
                                                                                               , mPERIODO _
                                                                                               , vTms.HorasExtraDobles _
                                                                                               , 0 _
                                                                                               , Ref_Acum_SubTQ _
                                                                                               , Acum_SubTQ _
                                                                                               , .Item("10").Exento_UMA)

                                .Item("10").Cap1 += vTms.HorasExtraDobles
                                .Item("10").Total += Datos_Pago_Hr_Dob(0)
                                Acum_SubTQ = Acum_SubTQ + Datos_Pago_Hr_Dob(3)
                                'EXTRAER EL EXENTO
                                vAux = Datos_Pago_Hr_Dob(1)
                                ' The exempt part is limited by what is left of the week's cap.
                                ' Example: cap 1000 and exempt 400 gives Exento +400 and a
                                ' remaining cap of 600. Exempt 1200 would take only 1000 and empty
                                ' the cap.
                                If vAux >= Horas_Exentas Then
                                    .Item("EX10").Total += Horas_Exentas
                                    .Item("10").Exento += Horas_Exentas
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Horas_Exentas = 0
                                Else
                                    .Item("EX10").Total += Datos_Pago_Hr_Dob(1)
                                    ' Excess pay reaches PGR1 only when the exempt part fit under
                                    ' the cap.
                                    .Item("PGR1").Total += Datos_Pago_Hr_Dob(2)
                                    .Item("10").Exento += Datos_Pago_Hr_Dob(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Horas_Exentas = Horas_Exentas - Datos_Pago_Hr_Dob(1)
                                    Horas_Exentas = IIf(Horas_Exentas <= 0, 0, Horas_Exentas)
                                End If
                                'Horas Triples
                                Dim Datos_Pago_Hr_Trip() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR _
                                                                                            , vTms.HorasExtraTriples)
                                ' Triple hours are fully taxable and their whole pay goes to PGR1.
                                ' Example: SueldoDiario 400 gives an hourly rate of 50, so 4
                                ' triple hours pay 600.
                                .Item("11").Cap1 += vTms.HorasExtraTriples
                                .Item("11").Total += Datos_Pago_Hr_Trip(0)
                                .Item("PGR1").Total += Datos_Pago_Hr_Trip(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                ' FESTIVO (17)
                                Dim Datos_Festivo() As Double = SUB_FESTIVO_(mTRABAJADOR _
                                                           , mPERIODO _
                                                           , vTms.FestivoActual _
                                                           , 0 _
                                                           , Ref_Acum_SubTQ _
                                                           , Acum_SubTQ _
                                                           , .Item("17").Exento_UMA)

                                .Item("17").Cap1 += vTms.FestivoActual
                                .Item("17").Total += Datos_Festivo(0)
                                Acum_SubTQ = Acum_SubTQ + Datos_Festivo(3)
                                'EXTRAER EL EXENTO
                                vAux = Datos_Festivo(1)
                                ' With cap left and holiday hours carrying a nonzero total, the
                                ' whole exempt part returned for holidays is taken, not limited to
                                ' the cap. The cap is then emptied, so later concepts of the week
                                ' get no exemption.
                                If vAux >= Horas_Exentas Or (Horas_Exentas > 0 And .Item("17").Total <> 0 And vTms.FestivoActual > 0) Then
                                    If Horas_Exentas > 0 Then
                                        .Item("EX17").Total += Datos_Festivo(1)
                                        .Item("17").Exento += Datos_Festivo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Horas_Exentas = 0
                                    ' This branch adds nothing to the exempt amounts; it only
                                    ' refreshes Gravado and keeps the cap at 0.
                                    ElseIf .Item("17").Total <> 0 And vAux > 0 Then

                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Horas_Exentas = 0
                                    End If
                                Else
                                    ' Reached when the holiday exempt part is below the cap and
                                    ' the condition above failed; a nonzero exempt part is taken
                                    ' and the cap shrinks, floored at 0.
                                    If vAux <> 0 Then

                                        .Item("EX17").Total += vAux
                                        .Item("17").Exento += vAux
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Horas_Exentas = Horas_Exentas - vAux
                                        Horas_Exentas = IIf(Horas_Exentas <= 0, 0, Horas_Exentas)
                                    Else
                                        If .Item("17").Total <> 0 And vAux > 0 Then

                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            Horas_Exentas = 0
                                        End If
                                    End If

                                End If
                                ' FIN  FESTIVO (17)

                                ' DESCANSO (18)
                                Dim Datos_Descanso() As Double = SUB_DESCANSO_(mTRABAJADOR _
                                                                  , mPERIODO _
                                                                  , vTms.DescansoActuales _
                                                                  , 0 _
                                                                  , Ref_Acum_SubTQ _
                                                                  , Acum_SubTQ _
                                                                  , .Item("18").Exento_UMA)


                                .Item("18").Cap1 += vTms.DescansoActuales
                                .Item("18").Total += Datos_Descanso(0)
                                Acum_SubTQ = Acum_SubTQ + Datos_Descanso(3)

                                'EXTRAER EL EXENTO
                                vAux = Datos_Descanso(1)
                                ' Rest-day work follows the same cap rule as double overtime,
                                ' writing into EX18 and sending excess to PGR1 only when the
                                ' exempt part fit.
                                If vAux >= Horas_Exentas Then
                                    .Item("EX18").Total += Horas_Exentas
                                    .Item("18").Exento += Horas_Exentas
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Horas_Exentas = 0
                                Else
                                    .Item("EX18").Total += Datos_Descanso(1)
                                    .Item("PGR1").Total += Datos_Descanso(2)
                                    .Item("18").Exento += Datos_Descanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Horas_Exentas = Horas_Exentas - Datos_Descanso(1)
                                    Horas_Exentas = IIf(Horas_Exentas <= 0, 0, Horas_Exentas)
                                End If
                                ' FIN DESCANSO (18)
                                'HORAS EXTRAS DOBLES FIJAS (10)
                                Dim Datos_Pago_Hr_Dob_Fs() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR _
                                                                                               , mPERIODO _
                                                                                               , vTms.HorasExtra_fijas _
                                                                                               , 0 _
                                                                                               , Ref_Acum_SubTQ _
                                                                                               , Acum_SubTQ _
                                                                                               , .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += vTms.HorasExtra_fijas
                                .Item("10C").Total += Datos_Pago_Hr_Dob_Fs(0)
                                ' Unlike the other concepts, the accumulator grows by the exempt
                                ' part at index 1 here, not index 3.
                                Acum_SubTQ += Datos_Pago_Hr_Dob_Fs(1)
                                vAux = Datos_Pago_Hr_Dob_Fs(1)
                                ' Fixed-overtime exemptions are booked into EX10, the same
                                ' accumulator as concept 10, and only while cap remains.
                                If vAux >= Horas_Exentas And Horas_Exentas > 0 Then
                                    .Item("EX10").Total += Horas_Exentas
                                    .Item("10C").Exento += Horas_Exentas
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Horas_Exentas = 0
                                Else

                                    If vAux > 0 And Horas_Exentas > 0 And vAux < Horas_Exentas Then
                                        .Item("EX10").Total += Datos_Pago_Hr_Dob_Fs(1)
                                        .Item("10C").Exento += Datos_Pago_Hr_Dob_Fs(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        Horas_Exentas = Horas_Exentas - Datos_Descanso(1)
                                        Horas_Exentas = IIf(Horas_Exentas <= 0, 0, Horas_Exentas)
                                    Else
                                        ' With nonzero 10C pay and no cap left, only Gravado is
                                        ' refreshed and the cap is set to 0.
                                        If .Item("10C").Total <> 0 And vAux >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            Horas_Exentas = 0
                                        End If
                                    End If
                                End If
                                ' The week marker advances only inside the priced branch, so the
                                ' accumulator reset above depends on it.
                                ReftQna = vTms.Semana
                            End If
                        Next

                        ' EX10 was zeroed at the start, but EX17 and EX18 were not, so EXEN
                        ' receives whatever those two hold in total.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Prices triple overtime at three times an hourly rate of SueldoDiario / 8. Index 2 mirrors
    ''' the pay, and indexes 1 and 3 stay 0. Zero or negative hours return an all-zero array of four
    ''' elements.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal Horas As Double) As Double()
        Dim varTMP(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SMD As Double
                    SMD = .SueldoDiario / 8

                    varTMP(0) = SMD * 3 * Horas
                    varTMP(2) = varTMP(0) 'Excedente

                    varTMP(2) = varTMP(0)
                Else
                End If
            End With
            Return varTMP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            ' After the message the function ends without a Return, so it yields Nothing and a
            ' caller indexing the result fails in its own handler.
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime at SueldoDiario / 8 × 2 per hour and splits it into exempt and excess
    ''' against a cap. The cap is the daily base times 10 for "Q" periods, or times 5 otherwise. The
    ''' returned exempt part is further limited by the running accumulator passed in as AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal Horas As Double _
                                , ByVal MontoAnterior As Double _
                                , ByVal nExentos As Integer _
                                , ByVal AcumEx As Double _
                                , ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim varTMP(4) As Double
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        Dim Base_Impuesto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Ref_Q_Sm As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        ' Example: UMA 100 in a "Q" period gives a cap of 1000.
                        Dim Ref_Qna_half As Double = (Base_Impuesto * Ref_Q_Sm)
                        varTMP(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        'NO SUPERA EL PISO DE 1 SALARIO MIN. '
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            varTMP(1) = varTMP(0)
                            varTMP(3) = varTMP(0)
                        Else
                            ' Above the minimum wage, half the pay is exempt up to the cap.
                            ' Example: pay 1000 gives exempt 500, excess 500, accumulator 500; pay
                            ' 2400 with cap 1000 gives exempt 1000, excess 1400.
                            If varTMP(0) / 2 <= Ref_Qna_half Then
                                varTMP(1) = varTMP(0) / 2 ' EXENTO 
                                varTMP(2) = varTMP(0) / 2 ' EXCEDENTE
                                varTMP(3) = varTMP(0) / 2 ' ACUMULADO PARA EL CALCULO DEL GRAVADO
                            Else
                                varTMP(1) = Ref_Qna_half    'EXENTO
                                varTMP(2) = varTMP(0) - Ref_Qna_half ' EXCEDENTE 
                                varTMP(3) = Ref_Qna_half    'ACUMULADO PARA EL CALCULO DEL GRAVADO
                            End If
                        End If

                        ' Example: AcumEx 700 plus 500 exceeds cap 1000, so exempt becomes 300 and
                        ' index 3 is set to the cap; at or under the cap, index 3 becomes AcumEx
                        ' plus this share.
                        If AcumEx + varTMP(3) > Ref_Qna_half Then
                            varTMP(1) = Ref_Qna_half - AcumEx
                            varTMP(1) = IIf(varTMP(1) < 0, 0, varTMP(1))
                            varTMP(3) = Ref_Qna_half
                        Else
                            varTMP(3) = AcumEx + varTMP(3)
                        End If
                    Else
                    End If
                End With
            End With
            Return varTMP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime at SueldoDiario / 7 × 2 per hour, with the same half-exempt split as
    ''' double overtime. Its cap is always 5 daily base amounts, whatever the period category, and
    ''' there is no accumulator limit.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal Horas As Double _
                                , ByVal MontoAnterior As Double _
                                , ByVal nExentos As Integer _
                                , ByVal AcumEx As Double _
                                , ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim varTMP(4) As Double
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        Dim Base_Impuesto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Ref_Qna_half As Double = (Base_Impuesto * 5)
                        ' Example: SueldoDiario 350 and 3 hours give 300; half is 150, under a cap
                        ' of 500, so exempt 150, excess 150, index 3 150.
                        varTMP(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                        'NO SUPERA EL PISO DE 1 SALARIO MIN. '
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            varTMP(1) = varTMP(0)
                            varTMP(3) = varTMP(0)
                        Else
                            If varTMP(0) / 2 <= Ref_Qna_half Then
                                varTMP(1) = varTMP(0) / 2 ' EXENTO 
                                varTMP(2) = varTMP(0) / 2 ' EXCEDENTE
                                varTMP(3) = varTMP(0) / 2 ' ACUMULADO PARA EL CALCULO DEL GRAVADO
                            Else
                                varTMP(1) = Ref_Qna_half    'EXENTO
                                varTMP(2) = varTMP(0) - Ref_Qna_half ' EXCEDENTE 
                                varTMP(3) = Ref_Qna_half    'ACUMULADO PARA EL CALCULO DEL GRAVADO
                            End If
                        End If
                    Else
                    End If
                End With
            End With
            Return varTMP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Try
        End Try
    End Function

End Class
