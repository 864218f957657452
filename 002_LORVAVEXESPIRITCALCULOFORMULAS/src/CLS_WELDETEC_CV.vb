' Calculates payroll concept amounts for one worker and one period by reading and writing entries
' of a concept collection keyed by code strings such as "01", "DVIG" or "PGR1". Each public p_
' function fills one concept. It takes either the manual capture fields Cap1, Cap2 or Cap3, or a
' value derived from other concepts or from the worker's SueldoDiario, and most then set Exento
' and Gravado = Total - Exento. Several functions read concepts that others fill, such as "DVIG"
' and "DPXP", and several add into the running "PGR1" total, so both call order and calling each
' one only once per calculation matter. p_10_HORAS_EXTRAS_ walks the overtime collection and posts
' the [amount, exempt, taxable] arrays that the private helpers return. Any exception is shown in
' a message box and leaves the concepts as far as they were updated.
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore.Extensions

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept "01" and can also write its day count into "DVIG" or "01".Cap1. There is no
    ''' return type or Return statement, so the function returns Nothing and its whole effect is on
    ''' mCONCEPTOS.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal modo As String)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    ' A captured Cap1 is read as days and wins over Cap2. For example, Cap1 = 15
                    ' with SueldoDiario 300 gives Total 4500 and also sets "DVIG".Total to 15.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' Cap2 is taken as a ready amount, not multiplied by the daily wage.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When "DVIG" was captured, its Total is the day count, and it is copied
                        ' into Cap1 so that "01" records the days it paid.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap1 is set from "DVIG" here as well, so the fallback branch below
                            ' still has days to multiply by.
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' Kardex data is loaded on the worker before the vigencia check and
                            ' the period movement call below run.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And evaluates both sides, so the vigencia check runs even when
                            ' modo is not "N". Only the combination of modo "N" and a passing
                            ' check leads to vig_sueldo_diario.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())

                                ' The amount is read from the worker after the call above, which
                                ' receives the worker itself as an argument. It is taken as the
                                ' Total directly, without multiplying by Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If


                        End If
                    End If

                    ' Concept "01" is treated as fully taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' "PGR1" is a running sum that each call adds to, so running this twice in one
                    ' calculation counts "01" twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills "01C". A captured Cap1 is used as the amount; otherwise the amount is SalarioMinimoDf
    ''' × "DVIG".Total. For example, 7 days at 250 gives 1750. "DVIG" must therefore already hold
    ''' the day count, as p_01_SUELDO_ can leave it. This concept is not added to "PGR1".
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("01C").Capturado Then
                        .Item("01C").Total = .Item("01C").Cap1
                    Else
                        .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                    End If


                End With

                ' The same "01C" entry is addressed by default indexer here and by Item above.
                ' Exento is zeroed before Gravado is derived, so the whole Total is taxable.
                mCONCEPTOS("01C").Exento = 0
                With mCONCEPTOS("01C")
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "02P". When captured, Cap1 is the amount and zero gives zero. Otherwise the days in
    ''' "DPXP".Total are stored in Cap1 and multiplied by SueldoDiario, so 5 days at 400 gives 2000.
    ''' Nothing is added to "PGR1".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02P")

                With mCONCEPTO
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DPXP").Total
                        .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as Total, without checking Capturado. If all
    ''' three are zero, Total keeps whatever value it already had, and that value is still added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' "PGR1" reads only Total, so adding it before Exento and Gravado are set does not
                ' change the sum.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills "04" only when it is captured with a nonzero Cap1, as Cap1 × gPARAMS02.CuartosExtras;
    ''' for example, 2 × 150 gives 300. In every other case the existing Total is left unchanged but
    ''' still added to "PGR1".
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the "04A" amount. Otherwise Total is left as it was before it is
    ''' added to "PGR1" and split into exempt and taxable parts.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total

                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays pending days as concept "05", with the day count kept in "DPEND". A captured nonzero
    ''' Cap1 gives the days directly. Otherwise days are derived only for a worker with no
    ''' perceptions in the previous period whose last movement is "A" or "R" and falls inside the
    ''' previous period.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' And and Or evaluate every operand here; these are not short-circuit
                    ' operators.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Both ends of the range are inclusive, so a movement dated on the first
                        ' or last day of the previous period qualifies.
                        If DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaInicialPeriodoAnt) >= 0 And DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaFinalPeriodoAnt) <= 0 Then
                            ' With DayOfYear, DateDiff counts days just as DateInterval.Day does.
                            ' For example, a movement on the 10th and a current period starting on
                            ' the 16th gives 6 days, which at SueldoDiario 300 makes "05" worth
                            ' 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' When neither branch assigns a value, the previous "05".Total is what gets added
                ' to "PGR1".
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same Cap1, Cap2, Cap3 precedence as p_03_BONIFICACION_ANUAL_ to the same concept
    ''' "03". Each call of either function adds "03".Total to "PGR1" again.
    ''' </summary>
    Public Function p_03_COMISIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime from the mCONCEPTOSHrs entries into "10" (double hours), "11" (triple
    ''' hours), "17" and "18", with the exempt parts also added to "EX10", "EX17" and "EX18". When
    ''' the collection is Nothing, nothing is touched. Each entry is handled on its own, and its
    ''' amounts are added onto the concepts with +=.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mACUMULADO As CLS_TIEMPoEXTRA
        Dim mTIEMPO As CLS_TIEMPoEXTRA
        Dim mImporte, mExento, mGravado, mImporteTriple, mExentoTriple, mGravadoTriple As Double
        Dim mDOBLES(), mTRIPLES(), mFESTIVO(), mDESCANSO() As Double
        Dim mCantidad As Double
        Dim mLimiteHoras As Integer
        Dim mExentos As Double
        Dim mCap11 As Double

        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mCONCEPTOS
                    .Item("10").Cap1 = 0
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    ' The captured "11".Cap1 is saved before the reset below clears it, so a
                    ' manual triple-hour quantity can still override the computed one.
                    mCap11 = .Item("11").Cap1
                    .Item("11").Cap1 = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    mACUMULADO = New CLS_TIEMPoEXTRA
                    ' Every field of mACUMULADO is overwritten by the current entry except
                    ' HorasExtraTotales, which sums across entries.
                    For Each mTIEMPO In mCONCEPTOSHrs
                        With mTIEMPO
                            mACUMULADO.DescansoActuales = .DescansoActuales
                            mACUMULADO.DescansoAnteriores = .DescansoAnteriores
                            mACUMULADO.DescansoTotal = .DescansoTotal
                            mACUMULADO.FestivoActual = .FestivoActual
                            mACUMULADO.FestivoAnteriores = .FestivoAnteriores
                            mACUMULADO.FestivoTotal = .FestivoTotal
                            mACUMULADO.HorasExtraActuales = .HorasExtraActuales
                            mACUMULADO.HorasExtraAnteriores = .HorasExtraAnteriores
                            mACUMULADO.HorasExtraTotales += .HorasExtraTotales
                            mACUMULADO.ClavePeriodo = .ClavePeriodo
                            mACUMULADO.Total = CDbl(IIf(mACUMULADO.Semana <> .Semana, 1, 0))
                            mACUMULADO.Semana = .Semana
                        End With

                        mImporte = 0
                        ' Up to 9 hours per entry are paid double and the rest triple. The
                        ' exemption multiplier passed to the helpers is 1.
                        mLimiteHoras = 9
                        mExentos = 1
                        mACUMULADO.Total = 0
                        mCantidad = 0

                        ' A non-truncated week is priced from the current-period fields
                        ' (Actuales); a truncated week is priced from the previous-period fields
                        ' (Anteriores).
                        If Not mACUMULADO.IsSemanaTrunca Then
                            ' For example, 12 current hours at SueldoDiario 400 gives 9 double
                            ' hours worth 400/8×2×9 = 900 and 3 triple hours worth 400/8×3×3 =
                            ' 450.
                            If mACUMULADO.HorasExtraActuales > mLimiteHoras Then
                                mCantidad = mLimiteHoras
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, 0, CInt(mExentos), .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mCantidad
                                .Item("10").Total += mDOBLES(0)
                                .Item("EX10").Total += mDOBLES(1)
                                .Item("10").Exento += mDOBLES(1)
                                ' Gravado is computed as amount minus exempt rather than from
                                ' index 2, because index 2 stays 0 when the whole amount is
                                ' exempt.
                                .Item("10").Gravado += (mDOBLES(0) - mDOBLES(1))
                                mCantidad = mACUMULADO.HorasExtraActuales - mLimiteHoras
                                ' A captured, nonzero saved "11" quantity replaces the computed
                                ' excess hours.
                                If mCap11 <> 0 And .Item("11").Capturado Then mCantidad = mCap11
                                mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCantidad)
                                .Item("11").Cap1 += mCantidad
                                .Item("11").Total += mTRIPLES(0)
                                .Item("11").Exento = 0
                                .Item("11").Gravado += mTRIPLES(0)
                            Else
                                mCantidad = mACUMULADO.HorasExtraActuales
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, 0, CInt(mExentos), .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mCantidad
                                .Item("10").Total += mDOBLES(0)
                                .Item("EX10").Total += mDOBLES(1)
                                .Item("10").Exento += mDOBLES(1)
                                .Item("10").Gravado += (mDOBLES(0) - mDOBLES(1))
                                ' When the hours are within the limit, triple hours are paid only
                                ' if "11" was captured with a quantity.
                                If mCap11 <> 0 And .Item("11").Capturado Then
                                    mCantidad = mCap11
                                    mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCantidad)
                                    .Item("11").Cap1 += mCantidad
                                    .Item("11").Total += mTRIPLES(0)
                                    .Item("11").Exento = 0
                                    .Item("11").Gravado += mTRIPLES(0)
                                End If
                            End If

                            ' A nonzero "17".Cap2 fixes the holiday Total. SUB_FESTIVO_ is still
                            ' called so that its exempt part reaches Exento and "EX17", and
                            ' Gravado is then the fixed Total minus the accumulated Exento.
                            If .Item("17").Cap2 <> 0 Then
                                mCantidad = mACUMULADO.FestivoActual
                                mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCantidad, mDOBLES(1), mExentos, .Item("17").Exento_UMA)
                                .Item("17").Total = .Item("17").Cap2
                                .Item("EX17").Total += mFESTIVO(1)
                                .Item("17").Exento += mFESTIVO(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                mCantidad = mACUMULADO.FestivoActual
                                mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCantidad, mDOBLES(1), mExentos, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += mCantidad
                                .Item("17").Total += mFESTIVO(0)
                                .Item("EX17").Total += mFESTIVO(1)
                                .Item("17").Exento += mFESTIVO(1)
                                .Item("17").Gravado += (mFESTIVO(0) - mFESTIVO(1))
                            End If

                            mCantidad = mACUMULADO.DescansoActuales
                            ' The exempt amounts of the double hours and the holidays are passed
                            ' as the prior amount for the rest-day calculation.
                            mDESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCantidad, mDOBLES(1) + mFESTIVO(1), mExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += mCantidad
                            .Item("18").Total += mDESCANSO(0)
                            .Item("EX18").Total += mDESCANSO(1)
                            .Item("18").Exento += mDESCANSO(1)
                            .Item("18").Gravado += (mDESCANSO(0) - mDESCANSO(1))
                        Else
                            ' For a truncated week, each helper is called twice, the second time
                            ' with the first call's exempt amount or amount as the prior amount.
                            ' Only the second result is posted, and only to Cap1, Total and the
                            ' matching "EX" concept.
                            If mACUMULADO.HorasExtraAnteriores > mLimiteHoras Then
                                mCantidad = mLimiteHoras
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, 0, CInt(mExentos), .Item("10").Exento_UMA)
                                mImporte = mDOBLES(0)
                                mExento = mDOBLES(1)
                                mGravado = mDOBLES(2)
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, mExento, CInt(mExentos), .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mCantidad
                                .Item("10").Total += mDOBLES(0)
                                .Item("EX10").Total += mDOBLES(1)
                                ' No captured override applies here; the excess over 9 previous
                                ' hours is always paid triple.
                                mCantidad = mACUMULADO.HorasExtraAnteriores - mLimiteHoras
                                mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCantidad)
                                mImporteTriple = mTRIPLES(0)
                                mExentoTriple = mTRIPLES(1)
                                mGravadoTriple = mTRIPLES(2)
                                .Item("11").Cap1 += mCantidad
                                .Item("11").Total += mImporteTriple
                                .Item("11").Exento = 0
                                .Item("11").Gravado += mImporteTriple
                            Else
                                mCantidad = mACUMULADO.HorasExtraAnteriores
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, 0, CInt(mExentos), .Item("10").Exento_UMA)
                                mImporte = mDOBLES(0)
                                mExento = mDOBLES(1)
                                mGravado = mDOBLES(2)
                                mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCantidad, mExento, CInt(mExentos), .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mCantidad
                                .Item("10").Total += mDOBLES(0)
                                .Item("EX10").Total += mDOBLES(1)
                            End If

                            ' With a fixed Cap2, the holiday helper runs only to provide
                            ' mFESTIVO(1), which the rest-day calculation below uses.
                            If .Item("17").Cap2 <> 0 Then
                                mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mACUMULADO.FestivoAnteriores, mDOBLES(1), mExentos, .Item("17").Exento_UMA)
                                .Item("17").Total = .Item("17").Cap2
                            Else
                                mCantidad = mACUMULADO.FestivoAnteriores
                                mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCantidad, mDOBLES(1), mExentos, .Item("17").Exento_UMA)
                                mImporte = mFESTIVO(0)
                                mExento = mFESTIVO(1)
                                mGravado = mFESTIVO(2)
                                mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCantidad, mImporte, mExentos, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += mCantidad
                                .Item("17").Total += mFESTIVO(0)
                                .Item("EX17").Total += mFESTIVO(1)
                            End If

                            ' Rest days follow the same two-call pattern, seeded with the exempt
                            ' amounts of the double hours and the holidays.
                            mCantidad = mACUMULADO.DescansoAnteriores
                            mDESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCantidad, mDOBLES(1) + mFESTIVO(1), mExentos, .Item("18").Exento_UMA)
                            mImporte = mDESCANSO(0)
                            mExento = mDESCANSO(1)
                            mGravado = mDESCANSO(2)
                            mDESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCantidad, mImporte, mExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += mCantidad
                            .Item("18").Total += mDESCANSO(0)
                            .Item("EX18").Total += mDESCANSO(1)
                        End If
                    Next
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple-hour pay is SueldoDiario / 8 × 3 × Horas; for example, 400 and 3 hours gives 450.
    ''' Index 0 and index 2 hold the amount and index 1 stays 0, so nothing is exempt. When Horas ≤
    ''' 0, all four elements (upper bound 3) are zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim mRESULTADO(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mRESULTADO(0) = .SueldoDiario / 8 * 3 * Horas
                    mRESULTADO(2) = mRESULTADO(0)
                    mRESULTADO(2) = mRESULTADO(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = mRESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay is SueldoDiario / 8 × 2 × Horas, returned as [amount, exempt, taxable]. The
    ''' exemption cap is 5 × nExentos days of UMA_Diario when ExentoUMA is set, or of
    ''' SalarioMinimoDf otherwise. When Horas ≤ 0, a zero array is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, ExentoUMA As Boolean) As Double()
        Dim mSalarioBase, mTopeExento As Double
        Dim mRESULTADO(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mSalarioBase = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    mTopeExento = mSalarioBase * 5 * nExentos
                    mRESULTADO(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A worker earning at most SalarioMinimoDf has the whole amount exempt, and
                    ' the taxable slot stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRESULTADO(1) = mRESULTADO(0)
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. For example, 400
                        ' daily and 9 hours gives 900, half of that is 450, and a base of 200
                        ' makes the cap 1000, so 450 is exempt and 450 taxable. With a base of 80
                        ' the cap is 400, giving 400 exempt and 500 taxable.
                        If mRESULTADO(0) / 2 <= mTopeExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2
                            mRESULTADO(2) = mRESULTADO(0) / 2
                        Else
                            mRESULTADO(1) = mTopeExento
                            mRESULTADO(2) = mRESULTADO(0) - mTopeExento
                        End If
                    End If
                End If
            End With
            SUB_HORAS_EXTRAS_DOBLES_P_ = mRESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay uses the same split as the double-hour helper, but its amount is SueldoDiario ×
    ''' 2 × Dias, counted in days. For example, 1 day at 400 gives 800, of which at most half is
    ''' exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        Dim mSalarioBase, mTopeExento As Double
        Dim mRESULTADO(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    mSalarioBase = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    mTopeExento = mSalarioBase * 5 * nExentos
                    mRESULTADO(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRESULTADO(1) = mRESULTADO(0)
                    Else
                        If mRESULTADO(0) / 2 <= mTopeExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2
                            mRESULTADO(2) = mRESULTADO(0) / 2
                        Else
                            mRESULTADO(1) = mTopeExento
                            mRESULTADO(2) = mRESULTADO(0) - mTopeExento
                        End If
                    End If
                End If
            End With
            SUB_DESCANSO_ = mRESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is SueldoDiario × 2 × Dias, with the same minimum-wage rule and half-up-to-cap
    ''' split as the other helpers.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        Dim mSalarioBase, mTopeExento As Double
        Dim mRESULTADO(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    mSalarioBase = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' The nExentos argument is replaced by Dias rounded up to a whole number, so
                    ' 1.5 becomes 2 and 2 stays 2. For example, 1.5 days at 400 gives 1200, half
                    ' of which is 600; with a base of 100 the cap is 100 × 5 × 2 = 1000, so 600 is
                    ' exempt.
                    nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                    mTopeExento = mSalarioBase * 5 * nExentos
                    mRESULTADO(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRESULTADO(1) = mRESULTADO(0)
                    Else
                        If mRESULTADO(0) / 2 <= mTopeExento Then
                            mRESULTADO(1) = mRESULTADO(0) / 2
                            mRESULTADO(2) = mRESULTADO(0) / 2
                        Else
                            mRESULTADO(1) = mTopeExento
                            mRESULTADO(2) = mRESULTADO(0) - mTopeExento
                        End If
                    End If
                End If
            End With
            SUB_FESTIVO_ = mRESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
