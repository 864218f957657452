' Each public method handles one payroll concept code. It reads the captured inputs (Capturado,
' Cap1, Cap2) from the concept collection and the worker's SueldoDiario, computes the concept's
' Total, splits it into Exento and Gravado, and writes the results back into the same collection
' instead of returning them. Several methods also add into shared accumulator concepts such as
' PGR1, EXEN and the EXnn entries with +=, so each should run once per calculation on a collection
' that starts from zero. Exempt caps come from gPARAMS02, using either the UMA daily value or the
' minimum wage depending on a per-concept flag. Order matters: 10C reads the Exento already stored
' on 10, 17 and 18, and 20A writes Cap1 and Capturado onto concept 21. Failures are reported
' through a message box and swallowed, and any partial updates stay in place.
Imports System.Windows.Forms

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits a double-pay amount for Dias days into exempt and taxed parts, with a cap of five
    ''' daily reference wages per started day, and counts exempt amounts already accumulated in
    ''' AcumEx. The returned array holds the total in index 0, exempt in 1, taxed in 2 and the new
    ''' accumulated exempt in 3; index 4 is never written and stays 0. With Dias of zero or less
    ''' every element is 0. If an exception is caught, the function falls through and returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal AplicaUMA As String) As Double()
        Try
            Dim dato(4) As Double
            Dim mSalDiario As Double
            Dim pExento As Double


            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        ' The reference daily wage is the UMA when the trimmed AplicaUMA equals
                        ' "SI", otherwise the minimum wage; the comparison is case sensitive.
                        mSalDiario = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Rounds the days up to whole days, so a partial day earns a full day's
                        ' cap: 2.5 gives 3, while 2 stays 2. The incoming nExentos value is
                        ' discarded, and because it is ByVal the caller's variable does not
                        ' change.
                        nExentos = IIf(Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                        pExento = mSalDiario * 5 * nExentos


                        ' Worked example: SueldoDiario 300, reference wage 100 and Dias 2 give
                        ' nExentos 2, pExento 1000 and dato(0) 1200.
                        dato(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        ' Workers paid at or below the reference wage get the whole amount as
                        ' exempt, and dato(2) starts at 0.
                        If mTRABAJADOR.SueldoDiario <= mSalDiario Then
                            dato(1) = dato(0)
                            dato(3) = dato(0)
                        Else

                            ' Otherwise half the amount is exempt, up to pExento. In the example
                            ' half is 600, which is under 1000, so 600 is exempt and 600 taxed.
                            If dato(0) / 2 <= pExento Then
                                dato(1) = dato(0) / 2
                                dato(2) = dato(0) / 2
                                dato(3) = dato(0) / 2
                            Else
                                dato(1) = pExento
                                dato(2) = dato(0) - pExento
                                dato(3) = pExento
                            End If
                        End If

                        ' Applies the cap across the accumulated exempt. With AcumEx 500, the
                        ' example's 500 + 600 exceeds 1000, so only 500 is exempt, 700 becomes
                        ' taxed and the running exempt is set to the cap of 1000.
                        If AcumEx + dato(3) > pExento Then
                            dato(1) = pExento - AcumEx
                            ' Clamps at zero when earlier amounts already used more than the cap,
                            ' which moves the whole amount to taxed.
                            If dato(1) < 0 Then dato(1) = 0
                            dato(2) = dato(0) - dato(1)
                            dato(3) = pExento
                        Else
                            dato(3) = AcumEx + dato(3)
                        End If

                    End If

                End With
            End With

            Return dato

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A: a captured Cap1 replaces Total, otherwise the Total already in the collection
    ''' is kept. The result is fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'PROCESO CODIGO 10A
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 10C acts only when captured. Total is Cap1 times a seventh of SueldoDiario times 2,
    ''' so Cap1 7 and SueldoDiario 350 give 7 × 50 × 2 = 700. The exempt part follows the same
    ''' half-up-to-five-reference-wages rule as SUB_FESTIVO_, but for one day only, and is then
    ''' limited by exempt already assigned to 10, 17 and 18, so those must be computed first. 10C is
    ''' not added into PGR1; its exempt goes into EX10 and EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'Calcular  tipo 10C  exento UMA
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        If mCONCEPTOS("10C").Capturado Then
                            mCONCEPTOS("10C").Total = mCONCEPTOS("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            mCONCEPTOS("10C").Exento = 0
                            mCONCEPTOS("10C").Gravado = 0
                            'MODIFICADO EL 28.12.24
                            '======
                            Dim mSalDiario As Double = IIf(mCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' One day's cap is five reference daily wages, for example 500 with a
                            ' reference wage of 100.
                            Dim pExento As Double = mSalDiario * 5
                            If mCONCEPTOS("10C").Total <> 0 Then
                                If mTRABAJADOR.SueldoDiario <= mSalDiario Then
                                    mCONCEPTOS("10C").Exento = mCONCEPTOS("10C").Total
                                    mCONCEPTOS("10C").Gravado = 0
                                Else
                                    ' In the example half of 700 is 350, within the 500 cap, so
                                    ' 350 is exempt and 350 taxed.
                                    If mCONCEPTOS("10C").Total / 2 <= pExento Then
                                        mCONCEPTOS("10C").Exento = mCONCEPTOS("10C").Total / 2
                                        mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total / 2
                                    Else
                                        mCONCEPTOS("10C").Exento = pExento
                                        mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - pExento
                                    End If
                                    'AJUSTE EXENTO IMSS
                                    Dim xExento As Double = mCONCEPTOS("10").Exento + mCONCEPTOS("17").Exento + mCONCEPTOS("18").Exento
                                    ' When the exempt already on 10, 17 and 18 exceeds the cap,
                                    ' pExento - xExento is negative, so Math.Max yields 0 and the
                                    ' whole 10C total becomes taxed.
                                    If xExento > pExento Then
                                        mCONCEPTOS("10C").Exento = Math.Max(0, pExento - xExento)
                                        mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                                    End If
                                End If
                                ' EX10 and EXEN accumulate with +=, so they must start from zero
                                ' for each worker.
                                mCONCEPTOS("EX10").Total += mCONCEPTOS("10C").Exento
                                mCONCEPTOS("EXEN").Total += mCONCEPTOS("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12: a captured Cap1 replaces Total, otherwise the existing Total is kept. The full
    ''' amount is taxed and added into PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("12").Capturado Then
                        mCONCEPTOS("12").Total = mCONCEPTOS("12").Cap1
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("12").Total
                    mCONCEPTOS("12").Exento = 0
                    mCONCEPTOS("12").Gravado = mCONCEPTOS("12").Total - mCONCEPTOS("12").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Concept 13 takes Cap1 only when the concept is captured and Cap1 is nonzero, so a captured
    ''' zero leaves any earlier Total in place. The amount is fully taxed and, unlike 13A, is not
    ''' added into PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'PROCESO CODIGO 13
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If mCONCEPTOS("13").Capturado Then
                            If mCONCEPTOS("13").Cap1 <> 0 Then
                                mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            End If
                        End If
                        mCONCEPTOS("13").Exento = 0
                        mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13A: a captured Cap1 replaces Total, and the whole amount is taxed and added into
    ''' PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            '13A    Compensacion Ejecutiva
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("13A").Capturado Then
                        mCONCEPTOS("13A").Total = mCONCEPTOS("13A").Cap1
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("13A").Total
                    mCONCEPTOS("13A").Exento = 0
                    mCONCEPTOS("13A").Gravado = mCONCEPTOS("13A").Total - mCONCEPTOS("13A").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 14 ignores Capturado and uses Cap1 whenever it is nonzero. A zero Cap1 keeps the
    ''' previous Total, which is then fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("14").Cap1 <> 0 Then
                        .Item("14").Total = .Item("14").Cap1
                    End If
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 15: Total is Cap1 times double SueldoDiario plus the Cap2 amount, so Cap1 2,
    ''' SueldoDiario 300 and Cap2 50 give 1250. The captured and uncaptured branches compute the
    ''' same product, and a zero Cap1 gives 0 either way.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added on every call, so a second call on the same collection would add
                ' it again.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16: when captured, Cap1 days are paid at SueldoDiario, or Cap2 is taken as an amount
    ''' if Cap1 is zero. The whole amount is exempt, and it is not added into PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PROCESO CODIGO 16

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If

                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A: when captured, Total is Cap1 times an eighth of SueldoDiario times 2, so Cap1 4
    ''' at 400 gives 400. Cap2 is then added even when the concept is not captured, on top of
    ''' whatever Total already held. The result is fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 16A
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then
                        .Item("16A").Total = .Item("16A").Cap1 * (mTRABAJADOR.SueldoDiario / 8) * 2
                    End If
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With



        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B: a captured Cap1 amount plus Cap2, fully taxed and added into PGR1. When not
    ''' captured, Cap2 is added onto the existing Total.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 16B
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16B").Capturado Then
                        .Item("16B").Total = .Item("16B").Cap1
                    End If
                    .Item("16B").Total += .Item("16B").Cap2
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 17B follows the same amount-plus-Cap2 pattern as 16B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 17B
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17 is recalculated on every call, whatever Capturado says. Total is Cap1 days at
    ''' double SueldoDiario plus Cap2, and half of it is exempt, capped at five reference daily
    ''' wages when Cap1 is below 2 and at ten otherwise. With SueldoDiario 300 and reference wage
    ''' 100, Cap1 1 gives Total 600 and exempt 300. Cap1 3 gives 1800, whose half of 900 is under
    ''' the 1000 cap, so 900 is exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 17
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mSalDiario As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' The threshold is on Cap1 itself, so a fractional Cap1 such as 1.5 still
                        ' uses the five-wage cap.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > (mSalDiario * 5) Then
                                .Item("17").Exento = (mSalDiario * 5)
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If

                        Else
                            If .Item("17").Total / 2 > (mSalDiario * 10) Then
                                .Item("17").Exento = (mSalDiario * 10)
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If

                        End If

                        ' EX17 is assigned rather than accumulated, so it holds only this
                        ' concept's exempt.
                        .Item("EX17").Total = .Item("17").Exento

                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 applies the same calculation as concept 17 to its own inputs and assigns its
    ''' exempt to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mSalDiario As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > (mSalDiario * 5) Then
                                .Item("18").Exento = (mSalDiario * 5)
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If

                        Else
                            If .Item("18").Total / 2 > (mSalDiario * 10) Then
                                .Item("18").Exento = (mSalDiario * 10)
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If

                        End If

                        .Item("EX18").Total = .Item("18").Exento

                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 runs only if Cap1 or Cap2 is nonzero or the concept is captured. When Cap2 is
    ''' present it takes precedence and is used as the number of days with no eligibility checks;
    ''' otherwise Cap1 days are used after the exclusions below. Total is days × SueldoDiario ×
    ''' PrimaDominical, the exempt is capped at one reference daily wage per day, and EX19 receives
    ''' the exempt. If PrimaDominical were 0.25, 2 days at 300 would give 150, under the 200 cap for
    ''' a reference wage of 100, so all 150 would be exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 19
            If mCONCEPTOS("19").Cap1 <> 0 Or mCONCEPTOS("19").Cap2 <> 0 Or mCONCEPTOS("19").Capturado = True Then

                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ' Here the reference wage is chosen by comparing Exento_UMA with
                                ' True, not by the AplicaUma text that other concepts use.
                                Dim mSalDiario As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (mSalDiario * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (mSalDiario * .Item("19").Cap2)
                                    .Item("19").Exento = (mSalDiario * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            Else

                                If .Item("19").Cap1 <> 0 Then
                                    ' Each exclusion list is searched for the trimmed value
                                    ' wrapped in commas, so an entry matches as a whole only if
                                    ' the parameter string also starts and ends with a comma.
                                    ' InStr returns a nonzero position on a match, which counts as
                                    ' True.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                                        ' For an excluded worker, Capturado is cleared and the
                                        ' method returns at once, leaving Total, Exento, Gravado
                                        ' and EX19 as they were.
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If
                                    ' Workers with either rest day equal to "DOMINGO" are excluded
                                    ' the same way; the comparison is case sensitive.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    Dim mSalDiario As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    If .Item("19").Total > (mSalDiario * .Item("19").Cap1) Then

                                        .Item("EX19").Total = (mSalDiario * .Item("19").Cap1)
                                        .Item("19").Exento = (mSalDiario * .Item("19").Cap1)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End If


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20: when captured, Cap1 is the number of days paid at SueldoDiario and is copied to
    ''' DVAC.Cap1, or Cap2 is taken as a direct amount if Cap1 is zero. When not captured, positive
    ''' days from DVAC.Total are paid instead and written back into Cap1, so 6 days at 300 give
    ''' 1800. With neither, the existing Total is kept. The result is fully taxed and added into
    ''' PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'PROCESO CODIGO 20

            With mCONCEPTOS

                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = CDbl(mTRABAJADOR.SueldoDiario) * CDbl(.Item("DVAC").Total)
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20A accrues vacation pay for the days in the period. The vacation days for the
    ''' worker's type and seniority row become a daily factor (days / 365), which is applied to DNOM
    ''' plus DPEND days, plus one extra day in some 31-day months. The same factor is stored in
    ''' concept 21's Cap1 and that concept is marked captured. The result is fully taxed and is not
    ''' added into PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' The month length comes from the period's FechaInicial, not from
                        ' FechaFinal.
                        Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim mRow() As DataRow
                        Dim mDiasPagoVac As Integer
                        Dim mPorcPrima As Double
                        Dim mFactorDias As Double
                        Dim mAdd15 As Integer = 0
                        ' The extra day needs all five conditions: a 31-day month, a category
                        ' starting with "Q", the month-closing period, a worker type starting with
                        ' "C", and PagoConfianza switched on. And evaluates every operand.
                        If mDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mAdd15 = 1
                        End If


                        ' Completed years of service up to FechaFinal, plus 1. A December hire
                        ' and a January period end count as 0 completed years, plus 1 gives 1.
                        ' The lookup row therefore depends on this count.
                        Dim mAntigAnios As Long = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                        Dim mAntigDias As Integer = mAntigAnios + 1

                        ' Single quotes in the worker type are doubled so the DataTable filter
                        ' stays well formed, and the seniority is compared as text.
                        mRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + CStr(mAntigDias) + "'")

                        mDiasPagoVac = 0
                        mPorcPrima = 0
                        mFactorDias = 0

                        ' With no matching row the factor stays 0, so 20A's total becomes 0 and
                        ' concept 21 receives a zero factor. If several rows match, only the first
                        ' is used.
                        If mRow.Length > 0 Then
                            mDiasPagoVac = CInt(mRow(0)("dias_vacaciones"))
                            mPorcPrima = CDbl(mRow(0)("porcentaje_prima"))
                            ' Floating division, so 12 vacation days give a factor of about
                            ' 0.032877.
                            mFactorDias = (mDiasPagoVac / 365)
                        End If


                        mCONCEPTOS("21").Cap1 = mFactorDias
                        mCONCEPTOS("21").Capturado = True

                        mCONCEPTOS("20A").Cap1 = mFactorDias
                        ' Example: a factor of 12/365, DNOM 15, DPEND 0, an extra day of 1 and
                        ' SueldoDiario 300 give 0.032877 × 16 × 300 ≈ 157.81.
                        mCONCEPTOS("20A").Total = mFactorDias * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + mAdd15) * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS("20A").Exento = 0
                        mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " + ex.Message)
        End Try

    End Function


End Class
