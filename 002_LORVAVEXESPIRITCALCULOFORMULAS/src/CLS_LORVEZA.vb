' Computes payroll perception concepts for one worker and one period and stores every result in
' the concept collection passed in; the public routines return no value. Each public routine fills
' Total, Exento and Gravado for its own concept code and adds its Total, or for overtime its
' taxable part, to the running sum in PGR1. The overtime routine first adds up the worker's
' time-extra records. It then calls private helpers that split each amount into exempt and taxable
' parts, using a cap of five times the GetSalarioMinimo_ value per allowance. Errors appear in a
' message box and are swallowed, so any values written before the failure stay in place.
Imports System.Windows.Forms

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    '01
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "01" is paid per day. The result reaches the caller only through mCONCEPTOS, and
        ' any exception leaves the concepts written so far unchanged.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' A hire or entry date after the period's end sets Total to zero and
                        ' leaves through Exit Try. Exento, Gravado and the PGR1 sum are then not
                        ' touched for this worker. Or evaluates both comparisons.
                        If mTRABAJADOR.FechaAlta > mPERIODO.FechaFinal Or mTRABAJADOR.FechaIngreso > mPERIODO.FechaFinal Then
                            mCONCEPTOS.Item("01").Total = 0
                            Exit Try
                        End If

                        ' When the concept accepts capture, a nonzero Cap1 is read as days and
                        ' takes priority over Cap2, which is read as a fixed amount. If both are
                        ' zero, the salary is zero.
                        If CBool(mCONCEPTOS.Item("01").Capturado) = True Then

                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then

                                mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("01").Cap1 'SE PUEDE MOVER DE POSICION AL ENDESARROLLARLO EN MODULO
                                ' Example: SueldoDiario 300 and Cap1 15 give Total 4500, and
                                ' DVIG.Total becomes 15 for any later concept that reads it.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2

                            Else
                                mCONCEPTOS.Item("01").Total = 0

                            End If

                        Else ' AQUI NO ADMITE CAPTURA!!!

                            ' Without capture, the days come from DVIG.Total, so that value must
                            ' already be set before this runs. Cap1 shows the day count, and the
                            ' movement branch below may overwrite it.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            ' A salary change inside the period splits the days. DiasMovimiento
                            ' days are paid at the new SueldoDiario and the remaining DVIG days at
                            ' SalarioAnterior. Example: DVIG 15, DiasMovimiento 5, SueldoDiario
                            ' 300 and SalarioAnterior 250 give 1500 + 2500 = 4000, with Cap1 5,
                            ' Cap2 300 and Cap3 10. Here .FechaInicial and .FechaFinal resolve to
                            ' mPERIODO, the innermost With.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) = True Then
                                Dim mMontoNuevo As Double = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                Dim mMontoAnterior As Double = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                                mCONCEPTOS.Item("01").Cap1 = mTRABAJADOR.DiasMovimiento
                                mCONCEPTOS.Item("01").Cap2 = mTRABAJADOR.SueldoDiario
                                mCONCEPTOS.Item("01").Cap3 = mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento
                                mCONCEPTOS.Item("01").Total = mMontoNuevo + mMontoAnterior
                            Else
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVIG").Total
                            End If
                        End If

                        ' Salary has no exempt part, so Gravado equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

                        ' PGR1 is shared by every routine in this class, and none of them resets
                        ' it. Running a routine twice for the same worker adds its Total twice.
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    '03
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "03" is amount-only: the first nonzero of Cap1, Cap2 and Cap3 becomes Total.
        ' Example: Cap1 0, Cap2 1200 and Cap3 500 give 1200. If all three are zero, Total keeps
        ' its previous value, and that value is still added to PGR1.
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("03").Cap1 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap1
                ElseIf mCONCEPTOS.Item("03").Cap2 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap2
                ElseIf mCONCEPTOS.Item("03").Cap3 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("03").Total
                mCONCEPTOS.Item("03").Exento = 0
                mCONCEPTOS.Item("03").Gravado = mCONCEPTOS.Item("03").Total - mCONCEPTOS.Item("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the same steps on the same concept "03" as p_03_BONIFICACION_ANUAL_. Each call adds the
    ''' current "03".Total to PGR1.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("03").Cap1 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap1
                ElseIf mCONCEPTOS.Item("03").Cap2 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap2
                ElseIf mCONCEPTOS.Item("03").Cap3 <> 0 Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("03").Total
                mCONCEPTOS.Item("03").Exento = 0
                mCONCEPTOS.Item("03").Gravado = mCONCEPTOS.Item("03").Total - mCONCEPTOS.Item("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    '04
    Public Function p_04_HONORARIOS_ASIMILABLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "04" uses the same first-nonzero capture rule, has no exempt part, and is added
        ' to PGR1.
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("04").Cap1 <> 0 Then
                    mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1
                ElseIf mCONCEPTOS.Item("04").Cap2 <> 0 Then
                    mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                ElseIf mCONCEPTOS.Item("04").Cap3 <> 0 Then
                    mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("04").Total
                mCONCEPTOS.Item("04").Exento = 0
                mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_HONORARIOS_ASIMILABLES_() : " & ex.Message)
        End Try

    End Function

    '05
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pending days are counted in DPEND.Total and paid into concept "05" at SueldoDiario per
        ' day.
        Try

            With mCONCEPTOS

                ' A captured DPEND with a nonzero Cap1 uses that day count directly. A captured
                ' DPEND whose Cap1 is zero also skips the automatic branch, so "05".Total keeps
                ' its previous value.
                If mCONCEPTOS.Item("DPEND").Capturado = True Then
                    'PERMITE CAPTURA
                    If mCONCEPTOS.Item("DPEND").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPEND").Total = mCONCEPTOS.Item("DPEND").Cap1
                        mCONCEPTOS.Item("05").Cap1 = mCONCEPTOS.Item("DPEND").Total
                        mCONCEPTOS.Item("05").Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    'NO PERMITE CAPTURA
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' This runs only when nothing was paid in the previous period, the last
                        ' movement is "A" or "R", and that movement falls inside the previous
                        ' period's dates. DateDiff with DayOfYear counts calendar days from the
                        ' movement to the current period's start. Example: a movement on the 10th,
                        ' a period starting on the 16th of the same month and SueldoDiario 200
                        ' give DPEND 6 and "05".Total 1200.
                        mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        mCONCEPTOS.Item("05").Cap1 = mCONCEPTOS.Item("DPEND").Total
                        mCONCEPTOS.Item("05").Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                End If

                ' This is added to PGR1 on every path, including when neither branch above set
                ' "05".Total.
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("05").Total
                mCONCEPTOS.Item("05").Exento = 0
                mCONCEPTOS.Item("05").Gravado = mCONCEPTOS.Item("05").Total - mCONCEPTOS.Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "05A" reads the first nonzero capture as a number of days and multiplies it by
    ''' SueldoDiario. Example: Cap1 0, Cap2 3 and SueldoDiario 200 give 600. If all captures are
    ''' zero, Total keeps its previous value and is still added to PGR1.
    ''' </summary>
    Public Function p_05A_DIAS_PENDIENTES_B4_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("05A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("05A").Total = mCONCEPTOS.Item("05A").Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTOS.Item("05A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("05A").Total = mCONCEPTOS.Item("05A").Cap2 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTOS.Item("05A").Cap3 <> 0 Then
                    mCONCEPTOS.Item("05A").Total = mCONCEPTOS.Item("05A").Cap3 * mTRABAJADOR.SueldoDiario

                End If


                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("05A").Total
                mCONCEPTOS.Item("05A").Exento = 0
                mCONCEPTOS.Item("05A").Gravado = mCONCEPTOS.Item("05A").Total - mCONCEPTOS.Item("05A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05A_DIAS_PENDIENTES_B4_() : " & ex.Message)
        End Try

    End Function

    '10,11,16,17,18
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no hours collection, the routine returns before anything is changed, including the
        ' resets below.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try

            Dim DcAnt As Double

            Dim HcAct As Double
            Dim HcAnt As Double

            Dim FcAnt As Double


            ' In the truncated-week branch, HcExsA, HcExsT, HcExsAnt and HcExsAct receive the
            ' results of the first helper calls. These values are never posted to any concept.
            Dim HcExsA As Double
            Dim HcExsT As Double
            Dim DcT As Double
            Dim HcExsAct As Double
            Dim HcExsAnt As Double

            Dim tmpHoras1() As Double
            ' tmpEx01 starts as zeros. That is the exempt amount SUB_DESCANSO_ receives when a
            ' captured 17.Cap2 skips the holiday calculation.
            Dim tmpEx01() As Double = {0, 0, 0, 0}

            With mCONCEPTOS

                ' Only these totals are reset. The Cap1 and Exento of 10, 17 and 18, and the
                ' totals of 17, 18, EX17 and EX18, are added to with += below.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                ' BIMS is only cleared here; nothing in this class adds to it.
                .Item("BIMS").Total = 0

                '--- INICIO DE LA SUMATORIA DE HORAS Y DIAS
                Dim tmpHrsDias As New CLS_TIEMPoEXTRA

                ' All time-extra records are folded into one accumulator, so everything below
                ' works on period totals. ClavePeriodo ends up holding the last record's value.
                For Each tmpConHr As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    With tmpConHr
                        tmpHrsDias.DescansoActuales += .DescansoActuales
                        tmpHrsDias.DescansoAnteriores += .DescansoAnteriores
                        tmpHrsDias.DescansoTotal += .DescansoTotal
                        tmpHrsDias.FestivoActual += .FestivoActual
                        tmpHrsDias.FestivoAnteriores += .FestivoAnteriores
                        tmpHrsDias.FestivoTotal += .FestivoTotal
                        tmpHrsDias.HorasExtraActuales += .HorasExtraActuales
                        tmpHrsDias.HorasExtraAnteriores += .HorasExtraAnteriores
                        tmpHrsDias.HorasExtraTotales += .HorasExtraTotales

                        tmpHrsDias.ClavePeriodo = .ClavePeriodo

                        ' Total serves as a counter here. It rises by one for each record whose
                        ' Semana differs from the previous one, and the first record is compared
                        ' with the accumulator's starting Semana. Consecutive records of the same
                        ' week count once.
                        tmpHrsDias.Total += IIf(tmpHrsDias.Semana <> .Semana, 1, 0)
                        tmpHrsDias.Semana = .Semana

                    End With

                Next tmpConHr
                '--- FIN DE LA SUMATORIA DE HORAS Y DIAS

                HcExsA = 0
                Dim limitePrimerasDobles As Integer = 18
                ' Any counted week change gives two exempt allowances, otherwise one. The counter
                ' is then cleared so it does not remain in Total.
                Dim nExentosDom As Double = IIf(tmpHrsDias.Total > 0, 2, 1)
                tmpHrsDias.Total = 0

                ' When IsSemanaTrunca is False, the current-period quantities are used. Otherwise
                ' the previous-period (Anteriores) quantities are used.
                If tmpHrsDias.IsSemanaTrunca = False Then

                    ' Only the first 18 hours are paid at double, and the rest go to concept "11"
                    ' at triple. Example: 20 hours at SueldoDiario 400 give a double part of
                    ' 400/8*2*18 = 1800 and a triple part of 50*3*2 = 300.
                    If tmpHrsDias.HorasExtraActuales > limitePrimerasDobles Then

                        HcAct = limitePrimerasDobles
                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAct, 0, nExentosDom) 'DOS PRIMERAS
                        .Item("10").Cap1 += HcAct
                        .Item("10").Total += tmpHoras1(0)
                        .Item("EX10").Total += tmpHoras1(1)
                        .Item("PGR1").Total += tmpHoras1(2)
                        .Item("10").Exento += tmpHoras1(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        HcAct = tmpHrsDias.HorasExtraActuales - limitePrimerasDobles '11
                        ' A nonzero captured 11.Cap1 replaces the computed excess hours. Cap1 is
                        ' then set to whichever count was paid.
                        If .Item("11").Cap1 <> 0 Then
                            HcAct = .Item("11").Cap1
                        End If
                        Dim tmpHoras0() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HcAct)
                        .Item("11").Cap1 = HcAct
                        .Item("11").Total += tmpHoras0(0)
                        .Item("PGR1").Total += tmpHoras0(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else

                        ' Up to 18 hours, everything is paid at double. Triple hours are paid only
                        ' if 11.Cap1 was captured.
                        HcAct = tmpHrsDias.HorasExtraActuales '0
                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAct, 0, nExentosDom)
                        .Item("10").Cap1 += HcAct
                        .Item("10").Total += tmpHoras1(0)
                        .Item("EX10").Total += tmpHoras1(1)
                        .Item("PGR1").Total += tmpHoras1(2)
                        .Item("10").Exento += tmpHoras1(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        If .Item("11").Cap1 <> 0 Then
                            HcAct = .Item("11").Cap1
                            Dim tmpHoras0() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HcAct)
                            .Item("11").Total += tmpHoras0(0)
                            .Item("PGR1").Total += tmpHoras0(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                    End If

                    ' With a captured amount in 17.Cap2, that amount becomes Total. The exempt
                    ' part added to EX17, Exento and PGR1 still comes from SUB_FESTIVO_ on
                    ' FestivoActual, and Gravado is Cap2 minus the accumulated Exento.
                    If .Item("17").Cap2 <> 0 Then
                        HcAct = tmpHrsDias.FestivoActual
                        tmpEx01 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HcAct, tmpHoras1(1), nExentosDom)
                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += tmpEx01(1)
                        .Item("PGR1").Total += tmpEx01(2)
                        .Item("17").Exento += tmpEx01(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        HcAct = tmpHrsDias.FestivoActual
                        tmpEx01 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HcAct, tmpHoras1(1), nExentosDom)
                        .Item("17").Cap1 += HcAct
                        .Item("17").Total += tmpEx01(0)
                        .Item("EX17").Total += tmpEx01(1)
                        .Item("PGR1").Total += tmpEx01(2)
                        .Item("17").Exento += tmpEx01(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                    DcT = tmpHrsDias.DescansoActuales
                    ' Rest days use SUB_DESCANSO_ with the same nExentosDom allowance count as the
                    ' overtime and holiday calls.
                    Dim tmpEx02() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DcT, tmpHoras1(1) + tmpEx01(1), nExentosDom)
                    .Item("18").Cap1 += DcT
                    .Item("18").Total += tmpEx02(0)
                    .Item("EX18").Total += tmpEx02(1)
                    .Item("PGR1").Total += tmpEx02(2)
                    .Item("18").Exento += tmpEx02(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else


                    ' Previous-period hours use the same 18-hour split, but each helper is called
                    ' twice and only the second result is posted. In this branch only Cap1, Total,
                    ' the EX totals and PGR1 of concepts 10, 17 and 18 change; their Exento and
                    ' Gravado do not.
                    If tmpHrsDias.HorasExtraAnteriores > limitePrimerasDobles Then
                        '11 VEZ
                        HcAnt = limitePrimerasDobles
                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAnt, 0, nExentosDom)
                        HcExsA = tmpHoras1(0)
                        HcExsT = tmpHoras1(1)
                        HcExsAnt = tmpHoras1(2)

                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAnt, HcExsT, nExentosDom)
                        .Item("10").Cap1 += HcAnt
                        .Item("10").Total += tmpHoras1(0)
                        .Item("EX10").Total += tmpHoras1(1)
                        .Item("PGR1").Total += tmpHoras1(2)

                        HcAnt = tmpHrsDias.HorasExtraAnteriores - limitePrimerasDobles
                        ' The triple-rate amounts stay in local variables, so neither concept "11"
                        ' nor PGR1 receives them in this branch.
                        Dim tmpHoras0() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HcAnt)
                        HcExsAct = tmpHoras0(0)
                        HcExsA = tmpHoras0(1)
                        HcExsAnt = tmpHoras0(2)

                    Else
                        '10 VEZ
                        HcAnt = tmpHrsDias.HorasExtraAnteriores
                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAnt, 0, nExentosDom)
                        HcExsA = tmpHoras1(0)
                        HcExsT = tmpHoras1(1)
                        HcExsAnt = tmpHoras1(2)

                        tmpHoras1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HcAnt, HcExsT, nExentosDom)
                        .Item("10").Cap1 += HcAnt
                        .Item("10").Total += tmpHoras1(0)
                        .Item("EX10").Total += tmpHoras1(1)
                        .Item("PGR1").Total += tmpHoras1(2)

                    End If

                    If .Item("17").Cap2 <> 0 Then

                        ' A captured 17.Cap2 sets Total only, and nothing is added to EX17 or PGR1
                        ' for holidays. tmpEx01 keeps its zeros for the rest-day call below.
                        .Item("17").Total = .Item("17").Cap2

                    Else
                        FcAnt = tmpHrsDias.FestivoAnteriores
                        tmpEx01 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FcAnt, tmpHoras1(1), nExentosDom)
                        HcExsA = tmpEx01(0)
                        HcExsT = tmpEx01(1)
                        HcExsAnt = tmpEx01(2)

                        tmpEx01 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FcAnt, HcExsA, nExentosDom)
                        .Item("17").Cap1 += FcAnt
                        .Item("17").Total += tmpEx01(0)
                        .Item("EX17").Total += tmpEx01(1)
                        .Item("PGR1").Total += tmpEx01(2)
                    End If

                    DcAnt = tmpHrsDias.DescansoAnteriores
                    Dim tmpEx02() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DcAnt, tmpHoras1(1) + tmpEx01(1), nExentosDom)
                    HcExsA = tmpEx02(0)
                    HcExsT = tmpEx02(1)
                    HcExsAnt = tmpEx02(2)

                    tmpEx02 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DcAnt, HcExsA, nExentosDom)
                    .Item("18").Cap1 += DcAnt
                    .Item("18").Total += tmpEx02(0)
                    .Item("EX18").Total += tmpEx02(1)
                    .Item("PGR1").Total += tmpEx02(2)

                End If

                ' EXEN collects the three exempt totals. EX17, EX18 and EXEN are not reset in this
                ' routine, so EXEN receives whatever EX17 and EX18 held before plus this run's
                ' amounts.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total


            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Every helper returns four values: [0] is the full amount, [1] the exempt part and [2] the
    ''' taxable part. Triple pay uses SueldoDiario/8 as the hourly rate, multiplied by 3, and all of
    ''' it is taxable. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim tmpEx() As Double = {0, 0, 0, 0}
        Try
            With mTRABAJADOR

                '9 HORAS RESANTES
                If Horas > 0 Then
                    tmpEx(0) = (.SueldoDiario / 8) * 3 * Horas
                    tmpEx(2) = tmpEx(0)
                    tmpEx(2) = tmpEx(0)

                End If
                Return tmpEx
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double pay is SueldoDiario/8 times 2 per hour. The exempt cap is the GetSalarioMinimo_ value
    ''' times 5 times nExentos. Example: SueldoDiario 400, minimum 200 and nExentos 1 with 18 hours
    ''' give 1800; half is 900, within the cap of 1000, so 900 is exempt and 900 taxable. With 24
    ''' hours the amount is 2400; half is 1200, above the cap, so 1000 is exempt and 1400 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()

        Dim tmpEx() As Double = {0, 0, 0, 0}

        Try

            Dim SalarioMinimoActual As Double
            Dim MontoExentoHoras As Double

            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then

                        '2 PRIMERAS + EXENTOS
                        SalarioMinimoActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MontoExentoHoras = (SalarioMinimoActual * 5) * nExentos

                        tmpEx(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' A daily wage at or below the minimum makes the whole amount exempt, and
                        ' the taxable part stays 0.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoActual Then

                            tmpEx(1) = tmpEx(0)

                        ElseIf (tmpEx(0) / 2) <= MontoExentoHoras Then

                            tmpEx(1) = tmpEx(0) / 2
                            tmpEx(2) = tmpEx(0) / 2

                        Else

                            tmpEx(1) = MontoExentoHoras
                            tmpEx(2) = tmpEx(0) - MontoExentoHoras

                        End If

                    End If

                    Return tmpEx

                End With
            End With

        Catch ex As Exception
            ' After a caught exception the function ends without Return and yields Nothing. A
            ' caller that indexes the result then fails into its own Catch.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days are paid at twice the daily wage per day, with the same exempt rules and cap as
    ''' double hours, using the caller's nExentos. Example: SueldoDiario 400, minimum 200, nExentos
    ''' 2 and 1 day give 800; half is 400, within the cap of 2000, so 400 is exempt and 400 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim tmpEx() As Double = {0, 0, 0, 0}
        Try
            Dim SalarioMinimoActual As Double
            Dim MontoExentoHoras As Double

            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then

                        '2 PRIMERAS + EXENTOS
                        SalarioMinimoActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        MontoExentoHoras = (SalarioMinimoActual * 5) * nExentos

                        tmpEx(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoActual Then

                            tmpEx(1) = tmpEx(0)

                        ElseIf (tmpEx(0) / 2) <= MontoExentoHoras Then

                            tmpEx(1) = tmpEx(0) / 2
                            tmpEx(2) = tmpEx(0) / 2

                        Else

                            tmpEx(1) = MontoExentoHoras
                            tmpEx(2) = tmpEx(0) - MontoExentoHoras

                        End If

                    End If


                End With
            End With

            Return tmpEx

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holidays are paid like rest days, at twice the daily wage per day, with the same three-way
    ''' exempt split.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim tmpEx() As Double = {0, 0, 0, 0}
        Try
            Dim SalarioMinimoActual As Double
            Dim MontoExentoHoras As Double

            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then

                        '2 PRIMERAS + EXENTOS
                        SalarioMinimoActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' The caller's nExentos is replaced by Dias rounded up to a whole number,
                        ' so 1.5 days give 2 and 2 days give 2. Example: SueldoDiario 400, minimum
                        ' 200 and 1.5 days give an amount of 1200 and a cap of 200*5*2 = 2000;
                        ' half is 600, so 600 is exempt and 600 taxable.
                        nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                        MontoExentoHoras = (SalarioMinimoActual * 5) * nExentos

                        tmpEx(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoActual Then

                            tmpEx(1) = tmpEx(0)

                        ElseIf (tmpEx(0) / 2) <= MontoExentoHoras Then

                            tmpEx(1) = tmpEx(0) / 2
                            tmpEx(2) = tmpEx(0) / 2

                        Else

                            tmpEx(1) = MontoExentoHoras
                            tmpEx(2) = tmpEx(0) - MontoExentoHoras

                        End If

                    End If


                End With
            End With

            Return tmpEx

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    '12
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "12" takes the first nonzero capture as Total, has no exempt part, and is added
        ' to PGR1. If all captures are zero, the previous Total is added again.
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("12").Cap1 <> 0 Then
                    mCONCEPTOS.Item("12").Total = mCONCEPTOS.Item("12").Cap1
                ElseIf mCONCEPTOS.Item("12").Cap2 <> 0 Then
                    mCONCEPTOS.Item("12").Total = mCONCEPTOS.Item("12").Cap2
                ElseIf mCONCEPTOS.Item("12").Cap3 <> 0 Then
                    mCONCEPTOS.Item("12").Total = mCONCEPTOS.Item("12").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("12").Total
                mCONCEPTOS.Item("12").Exento = 0
                mCONCEPTOS.Item("12").Gravado = mCONCEPTOS.Item("12").Total - mCONCEPTOS.Item("12").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    '13
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "13" follows the same first-nonzero capture rule, is fully taxable, and is added
        ' to PGR1.
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                ElseIf mCONCEPTOS.Item("13").Cap2 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap2
                ElseIf mCONCEPTOS.Item("13").Cap3 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("13").Total
                mCONCEPTOS.Item("13").Exento = 0
                mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "13A" follows the same rule. Its Total, old or new, is always added to PGR1, and
    ''' Gravado equals Total.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("13A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("13A").Total = mCONCEPTOS.Item("13A").Cap1
                ElseIf mCONCEPTOS.Item("13A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("13A").Total = mCONCEPTOS.Item("13A").Cap2
                ElseIf mCONCEPTOS.Item("13A").Cap3 <> 0 Then
                    mCONCEPTOS.Item("13A").Total = mCONCEPTOS.Item("13A").Cap3
                End If

                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("13A").Total
                mCONCEPTOS.Item("13A").Exento = 0
                mCONCEPTOS.Item("13A").Gravado = mCONCEPTOS.Item("13A").Total - mCONCEPTOS.Item("13A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try

    End Function
End Class
