' Computes the entries of a concept collection keyed by codes such as "08", "10" and "17". Each
' entry is derived from its captured values Cap1 and Cap2, the worker's SueldoDiario and the value
' returned by GetSalarioMinimo_. Each public p_ method sets an entry's Total, splits it into
' Exento and Gravado, and adds to the running totals "PGR1" and, for some concepts, "EXEN"; those
' are added onto rather than reset, so running a method twice adds its amount twice.
' p_10_HORAS_EXTRAS_ groups overtime rows by week and passes each week to the private SUB_
' helpers, which return amount arrays and carry a running exempt sum from call to call. Every
' method catches its own exceptions and shows them in a message box, keeping any updates already
' made.
Imports LORVAVEX.CALCULO.FORMULAS

Imports LORVAVEX.Data
Imports LORVAVEX.Data.CALCULO
Imports LORVAVEX.Data.Calculo.DATOS
Imports LORVAVEX.Data.Calculo.Catalogos
Imports LORVAVEX.Data.Calculo.Reportes
Imports LORVAVEX.CALCULO
Imports LORVAVEX.CALCULO.SERVICES
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

#Region "Sub Formulas"

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is recomputed only for a captured entry, as Cap1 days at twice
                ' SueldoDiario plus Cap2. For example, Cap1 1.5, SueldoDiario 300 and Cap2 50 give
                ' 1.5 × 600 + 50 = 950.
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1) * (mTRABAJADOR.SueldoDiario * 2) + (.Item("08").Cap2)
                End If

                ' PGR1 is added to whether or not Capturado was set, so an uncaptured entry
                ' contributes whatever Total it already held, all of it taxable.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Jornada  - Horas Extras
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no overtime rows the method returns before the resets below, so the 10, EX10 and 11
        ' totals keep their earlier values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO


                Dim mHEXTRAS As CLS_COLLECTION_CONCEPTOS
                mHEXTRAS = mCONCEPTOS
                Dim ACUM_EXENTO As Double
                ' Only these three totals are cleared. Cap1 and Exento of 10 and 11, and the
                ' fields of 17, 18, EX17 and EX18, are added onto below, so they start from
                ' whatever they already hold.
                mHEXTRAS.Item("10").Total = 0
                mHEXTRAS.Item("EX10").Total = 0
                mHEXTRAS.Item("11").Total = 0
                ACUM_EXENTO = 0
                Dim Semana As Integer
                Dim CNTHrs As CLS_TIEMPoEXTRA
                Dim RowHrs As CLS_TIEMPoEXTRA
                Dim CL_TE As New CLS_TIEMPoEXTRA_COLLECTION

                ' Sums consecutive rows with the same Semana into one accumulator per week, keyed
                ' in CL_TE by the week number as text. Grouping follows input order, so rows of
                ' one week separated by another week start a fresh accumulator. Semana starts at
                ' 0, so a first row whose Semana is 0 takes the lookup branch.
                For Each RowHrs In mCONCEPTOSHrs
                    If RowHrs.Semana <> Semana Then
                        CNTHrs = New CLS_TIEMPoEXTRA
                        CNTHrs.ClaveConcepto = RowHrs.Semana.ToString
                    Else
                        CNTHrs = CL_TE(RowHrs.Semana.ToString)
                    End If
                    With CNTHrs
                        .DescansoActuales += RowHrs.DescansoActuales
                        .DescansoAnteriores += RowHrs.DescansoAnteriores
                        .DescansoTotal += RowHrs.DescansoTotal
                        .FestivoActual += RowHrs.FestivoActual
                        .FestivoAnteriores += RowHrs.FestivoAnteriores
                        .FestivoTotal += RowHrs.FestivoTotal
                        .HorasExtraActuales += RowHrs.HorasExtraActuales
                        .HorasExtraAnteriores += RowHrs.HorasExtraAnteriores
                        .HorasExtraTotales += RowHrs.HorasExtraTotales
                    End With
                    CNTHrs.ClavePeriodo = RowHrs.ClavePeriodo
                    CNTHrs.Semana = RowHrs.Semana
                    CL_TE.Add(CNTHrs)
                    Semana = RowHrs.Semana
                Next
                For Each RowHrs In CL_TE
                    Dim fDiaFestivo As Double = 1
                    ' With fDiaFestivo fixed at 1 the weekly threshold is 9 hours. fDiaFestivo is
                    ' also the nExentos passed to the helpers below, so their exempt cap is five
                    ' times mMinimo.
                    Dim mHrsSemanal As Integer = 9 * fDiaFestivo
                    With RowHrs
                        ' Splits the week's current overtime at the threshold: 12 hours give 9
                        ' double and 3 triple, and 5 hours give 5 double and 0 triple. Both fields
                        ' are added onto, not assigned.
                        .HorasExtraDobles += IIf(RowHrs.HorasExtraActuales >= mHrsSemanal, mHrsSemanal, RowHrs.HorasExtraActuales)
                        .HorasExtraTriples += IIf(RowHrs.HorasExtraActuales >= mHrsSemanal, RowHrs.HorasExtraActuales - mHrsSemanal, 0)
                    End With

                    If Not CNTHrs.IsSemanaTrunca Then
                        ' ACUM_EXENTO carries the exempt amount already granted in this call,
                        ' across weeks and across the double-hour, holiday and rest-day helpers.
                        ' Each helper grants exempt only up to its cap minus that running sum.
                        Dim mArreglo() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, RowHrs.HorasExtraDobles, 0, fDiaFestivo, ACUM_EXENTO)
                        mHEXTRAS.Item("10").Cap1 += RowHrs.HorasExtraDobles
                        mHEXTRAS.Item("10").Total += mArreglo(0)
                        mHEXTRAS.Item("EX10").Total += mArreglo(1)
                        ' PGR1 receives slot 2, the taxable part, rather than the full amount in
                        ' slot 0. When SueldoDiario is at or below mMinimo, slot 2 is 0 and
                        ' nothing is added.
                        mHEXTRAS.Item("PGR1").Total += mArreglo(2)
                        mHEXTRAS.Item("10").Exento += mArreglo(1)
                        ' Gravado is recomputed from the running Total and Exento after each week,
                        ' so it covers all weeks processed so far.
                        mHEXTRAS.Item("10").Gravado = mHEXTRAS.Item("10").Total - mHEXTRAS.Item("10").Exento
                        ACUM_EXENTO += mArreglo(1)


                        ' Triple hours have no exempt part: the helper fills slots 0 and 2 only,
                        ' and Exento of 11 is forced to 0.
                        Dim mHXT() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, RowHrs.HorasExtraTriples)
                        mHEXTRAS.Item("11").Cap1 += RowHrs.HorasExtraTriples
                        mHEXTRAS.Item("11").Total += mHXT(0)
                        mHEXTRAS.Item("PGR1").Total += mHXT(2)
                        mHEXTRAS.Item("11").Exento = 0
                        mHEXTRAS.Item("11").Gravado = mHEXTRAS.Item("11").Total - mHEXTRAS.Item("11").Exento

                        '' FESTIVO TRABAJADO
                        Dim mArreglo4() As Double
                        ' SUB_FESTIVO_ replaces the fDiaFestivo argument with the holiday days
                        ' rounded up, so its exempt cap depends on FestivoActual.
                        mArreglo4 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, RowHrs.FestivoActual, 0, fDiaFestivo, ACUM_EXENTO)

                        mHEXTRAS.Item("17").Cap1 += RowHrs.FestivoActual
                        mHEXTRAS.Item("17").Total += mArreglo4(0)
                        mHEXTRAS.Item("EX17").Total += mArreglo4(1)
                        mHEXTRAS.Item("PGR1").Total += mArreglo4(2)
                        mHEXTRAS.Item("17").Exento += mArreglo4(1)
                        mHEXTRAS.Item("17").Gravado = mHEXTRAS.Item("17").Total - mHEXTRAS.Item("17").Exento
                        ACUM_EXENTO += mArreglo4(1)

                        'DESCANSO TRABAJADO
                        Dim mArreglo2() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, RowHrs.DescansoActuales, 0, fDiaFestivo, ACUM_EXENTO)
                        ' Rest days use the nExentos of 1 passed in, so their exempt cap stays
                        ' five times mMinimo whatever the number of days.
                        mHEXTRAS.Item("18").Cap1 += RowHrs.DescansoActuales
                        mHEXTRAS.Item("18").Total += mArreglo2(0)
                        mHEXTRAS.Item("EX18").Total += mArreglo2(1)
                        mHEXTRAS.Item("PGR1").Total += mArreglo2(2)
                        mHEXTRAS.Item("18").Exento += mArreglo2(1)
                        mHEXTRAS.Item("18").Gravado = mHEXTRAS.Item("18").Total - mHEXTRAS.Item("18").Exento
                        ACUM_EXENTO += mArreglo2(1)


                    End If
                Next

                ' EX17 and EX18 are not cleared here, while p_17_FESTIVOTRABAJADO_ and
                ' p_18_DESCANSOTRABAJADO_ assign them outright. The order in which these methods
                ' run therefore decides what reaches EXEN.
                mHEXTRAS.Item("EXEN").Total += mHEXTRAS.Item("EX10").Total
                mHEXTRAS.Item("EXEN").Total += mHEXTRAS.Item("EX17").Total
                mHEXTRAS.Item("EXEN").Total += mHEXTRAS.Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Horas at three times the hourly rate SueldoDiario / 8, storing it as both the amount
    ''' (slot 0) and the taxable part (slot 2). For example, SueldoDiario 400 and 3 hours give 50 ×
    ''' 3 × 3 = 450. Slots 1 and 3 stay 0, and Horas of 0 or less leaves every slot 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Declares indexes 0 through 3.
        Dim mResultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mResultado(0) = .SueldoDiario / 8 * 3 * Horas
                    mResultado(2) = mResultado(0)
                    mResultado(2) = mResultado(0)
                End If
            End With
            Return mResultado
        Catch ex As Exception
            ' After a caught exception no Return runs, so the caller receives Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays overtime at twice the hourly rate, taken as SueldoDiario / 8, and splits it into exempt
    ''' and taxable parts. Result slots are 0 for the full amount, 1 for the exempt part, 2 for the
    ''' taxable part and 3 for the exempt amount so far, AcumEx included. Every slot
    ''' stays 0 when Horas is 0 or less.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        ' Declares indexes 0 through 4; slot 4 is never written.
        Dim mResultado(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim mMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The exempt cap scales with nExentos: mMinimo 200 and nExentos 1 give
                        ' 1000.
                        Dim mTopeExento As Double = mMinimo * 5 * nExentos
                        mResultado(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below mMinimo the whole amount is exempt and slot 2 stays 0; above
                        ' it, half is exempt up to the cap. For example, SueldoDiario 400 and 9
                        ' hours give 400 / 8 × 2 × 9 = 900, whose half 450 is under a cap of 1000,
                        ' so 450 is exempt and 450 taxable.
                        If mTRABAJADOR.SueldoDiario <= mMinimo Then
                            mResultado(1) = mResultado(0)
                            mResultado(3) = mResultado(0)
                        Else
                            If mResultado(0) / 2 <= mTopeExento Then
                                mResultado(1) = mResultado(0) / 2
                                mResultado(2) = mResultado(0) / 2
                                mResultado(3) = mResultado(0) / 2
                            Else
                                mResultado(1) = mTopeExento
                                mResultado(2) = mResultado(0) - mTopeExento
                                mResultado(3) = mTopeExento
                            End If
                        End If

                        ' Applies the cap across calls. With AcumEx 700 and 450 more, 1150 exceeds
                        ' 1000, so exempt drops to 300 and slot 3 becomes 1000; under the cap,
                        ' slot 3 becomes AcumEx plus this call's exempt. Only slots 1 and 3 change
                        ' here, so slot 2 keeps its earlier value.
                        If AcumEx + mResultado(3) > mTopeExento Then
                            mResultado(1) = mTopeExento - AcumEx
                            If mResultado(1) < 0 Then mResultado(1) = 0
                            mResultado(3) = mTopeExento
                        Else
                            mResultado(3) = AcumEx + mResultado(3)
                        End If

                    End If
                End With
            End With
            Return mResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the exempt split and cap rules of SUB_HORAS_EXTRAS_DOBLES_P_, but the amount is Dias
    ''' at twice the full SueldoDiario. For example, SueldoDiario 400 and 1 day give 800, of which
    ''' half (400) is exempt under a cap of 1000 when mMinimo is 200 and nExentos is 1.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mResultado(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim mMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim mTopeExento As Double = mMinimo * 5 * nExentos
                        mResultado(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mMinimo Then
                            mResultado(1) = mResultado(0)
                            mResultado(3) = mResultado(0)
                        Else
                            If mResultado(0) / 2 <= mTopeExento Then
                                mResultado(1) = mResultado(0) / 2
                                mResultado(2) = mResultado(0) / 2
                                mResultado(3) = mResultado(0) / 2
                            Else
                                mResultado(1) = mTopeExento
                                mResultado(2) = mResultado(0) - mTopeExento
                                mResultado(3) = mTopeExento
                            End If
                        End If

                        If AcumEx + mResultado(3) > mTopeExento Then
                            mResultado(1) = mTopeExento - AcumEx
                            If mResultado(1) < 0 Then mResultado(1) = 0
                            mResultado(3) = mTopeExento
                        Else
                            mResultado(3) = AcumEx + mResultado(3)
                        End If

                    End If
                End With
            End With
            Return mResultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like SUB_DESCANSO_, except that the nExentos argument is replaced by Dias rounded up
    ''' to a whole number, so the cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mResultado(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim mMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up: 1.5 gives 2, 2 stays 2 and 0.25 gives 1. With mMinimo
                        ' 200, 1.5 days cap the exempt part at 200 × 5 × 2 = 2000.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1D, Decimal.Truncate(Dias))
                        Dim mTopeExento As Double = mMinimo * 5 * nExentos
                        mResultado(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mMinimo Then
                            mResultado(1) = mResultado(0)
                            mResultado(3) = mResultado(0)
                        Else
                            If mResultado(0) / 2 <= mTopeExento Then
                                mResultado(1) = mResultado(0) / 2
                                mResultado(2) = mResultado(0) / 2
                                mResultado(3) = mResultado(0) / 2
                            Else
                                mResultado(1) = mTopeExento
                                mResultado(2) = mResultado(0) - mTopeExento
                                mResultado(3) = mTopeExento
                            End If
                        End If

                        If AcumEx + mResultado(3) > mTopeExento Then
                            mResultado(1) = mTopeExento - AcumEx
                            If mResultado(1) < 0 Then mResultado(1) = 0
                            mResultado(3) = mTopeExento
                        Else
                            mResultado(3) = AcumEx + mResultado(3)
                        End If

                    End If
                End With
            End With
            Return mResultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Jornada  - Horas Extras
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Cap1 is taken as the amount only when captured; otherwise the existing Total is
                ' kept. Either way it is added to PGR1 as fully taxable.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Jornada  - Anticipo Sueldo
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A non-zero Cap1 counts days at SueldoDiario, and Cap2 is then added on: Cap1
                    ' 2, SueldoDiario 300 and Cap2 100 give 700. When Cap1 is 0, the earlier Total
                    ' is kept and Cap2 is added to it.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Aguinaldos - Gratificaciones
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Applies the rule of p_12_ANTICIPO_SUELDO_ to entry 13: days at SueldoDiario
                    ' when Cap1 is non-zero, plus Cap2, all of it taxable.
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total

                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCapPeriodo As Double
                Dim mCapanterior As Double
                ' Cap1 is the taxable part and Cap2 the exempt part: Cap1 500 and Cap2 200 give
                ' Total 700, add 500 to PGR1 and add 200 to EXEN. The locals start at 0, so the If
                ' tests change nothing when a captured value is 0.
                If .Item("14").Cap1 <> 0 Then mCapPeriodo = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then mCapanterior = .Item("14").Cap2
                .Item("14").Total = mCapPeriodo + mCapanterior
                .Item("PGR1").Total += mCapPeriodo
                .Item("EXEN").Total += mCapanterior
                .Item("14").Exento = mCapanterior
                .Item("14").Gravado = mCapPeriodo
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Jornada  - Turno Doble
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both branches give Cap1 days at twice SueldoDiario, since a Cap1 of 0 yields 0
                ' either way. For example, Cap1 1 and SueldoDiario 300 give 600, and Cap2 is then
                ' added.
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Jornada  - Gastos propios   - compensaciones
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Applies the rule of p_12_ANTICIPO_SUELDO_ to entry 16, so a zero Cap1 keeps
                    ' the earlier Total before Cap2 is added.
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try


    End Function
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is taken as the amount directly, with no SueldoDiario factor, and is
                    ' fully taxable.
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total += .Item("16A").Total

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try


    End Function
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is taken as the amount directly, as for entry 16A, and nothing of it is
                    ' exempt.
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total += .Item("16B").Total

                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Jornada  - FESTIVO 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The amount is Cap1 days at twice SueldoDiario plus Cap2: Cap1 1,
                    ' SueldoDiario 400 and Cap2 0 give 800.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Half the Total is exempt, capped at 5 × mMinimo for fewer than 2 days and at
                    ' 10 × mMinimo otherwise. With mMinimo 200, a Total of 800 gives 400 exempt
                    ' under a cap of 1000. Cap1 3 with SueldoDiario 1000 gives 6000, whose half
                    ' 3000 is cut to 2000, leaving 4000 taxable.
                    If .Item("17").Cap1 < 2 Then

                        If .Item("17").Total / 2 > mMinimo * 5 Then

                            .Item("17").Exento = mMinimo * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2

                        End If

                    Else

                        If .Item("17").Total / 2 > mMinimo * 10 Then
                            .Item("17").Exento = mMinimo * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2

                        End If
                    End If
                    ' EX17 is assigned, not added to, and EXEN is left unchanged here; only
                    ' p_10_HORAS_EXTRAS_ adds EX17 into EXEN.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Jornada  - DESCANSO
    ''' </summary>
    ''' <remarks></remarks>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Uses the amount and exempt rules of p_17_FESTIVOTRABAJADO_ for entry 18. A
                    ' Cap1 of 1.5 still falls under the 5 × mMinimo cap, because the test is only
                    ' Cap1 below 2.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then

                        If .Item("18").Total / 2 > mMinimo * 5 Then

                            .Item("18").Exento = mMinimo * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2

                        End If

                    Else

                        If .Item("18").Total / 2 > mMinimo * 10 Then
                            .Item("18").Exento = mMinimo * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2

                        End If
                    End If
                    ' Overwrites EX18, replacing anything p_10_HORAS_EXTRAS_ added there if that
                    ' method ran first.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
