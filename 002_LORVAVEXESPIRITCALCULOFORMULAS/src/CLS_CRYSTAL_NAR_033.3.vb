' Computes payroll concept amounts for one worker and period. Each public p_ function reads the
' captured inputs of a concept item in mCONCEPTOS (Capturado, Cap1, Cap2, Cap3), the worker's
' SueldoDiario and global values in gPARAMS02, then writes that item's Total, Exento and Gravado.
' Exempt parts are usually capped at a multiple of gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf, chosen per item by its AplicaUma or Exento_UMA flag. Several
' functions add into shared items such as PGR1, EXEN, EX10, EX17, EX18 and EX19. p_10C reads the
' Exento of items 10, 17 and 18, so it depends on those being computed first. Errors are shown in
' a message box and not rethrown, so an item can be left partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array. RET(0) is the amount (SueldoDiario × 2 × Dias), RET(1) the exempt
    ''' part granted by this call, RET(2) the taxable part, and RET(3) the running exempt total
    ''' after this call. The cap T_Exentos is the daily base × 5 × nExentos. AcumEx is the exempt
    ''' amount already taken against that cap. When Dias &lt;= 0 the array comes back all zeros. On
    ''' an exception the function ends without Return, so the caller gets Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim VSD As CLS_TRABAJADORc
            Dim VSP As CLS_PERIODO
            Dim SM_Diario2 As Double
            Dim T_Exentos As Double
            Dim RET(4) As Double
            VSD = mTRABAJADOR
            VSP = mPERIODO
            If Dias > 0 Then
                ' IIf evaluates both arguments and returns Object, which is converted back to
                ' Double here.
                SM_Diario2 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                T_Exentos = SM_Diario2 * 5 * nExentos
                RET(0) = VSD.SueldoDiario * 2 * Dias
                ' This test compares against SalarioMinimoDf even when ExentoUMA picked the UMA
                ' value for the cap. Under it, the whole amount counts as exempt and RET(2) stays
                ' 0.
                If VSD.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RET(1) = RET(0)
                    RET(3) = RET(0)
                Else
                    ' Worked example: SueldoDiario 300, Dias 1, base 100, nExentos 1. T_Exentos is
                    ' 500 and RET(0) is 600. Half of RET(0) is 300, which is within 500, so
                    ' RET(1), RET(2) and RET(3) are each 300.
                    If RET(0) / 2 <= T_Exentos Then
                        RET(1) = RET(0) / 2
                        RET(2) = RET(0) / 2
                        RET(3) = RET(0) / 2
                    Else
                        RET(1) = T_Exentos
                        RET(2) = RET(0) - T_Exentos
                        RET(3) = T_Exentos
                    End If
                End If

                ' Enforces the cap across earlier grants. Continuing the example with AcumEx 400:
                ' 400 + 300 exceeds 500, so RET(1) becomes 100 and RET(3) becomes 500. If AcumEx
                ' already exceeds the cap, RET(1) is floored at 0.
                If AcumEx + RET(3) > T_Exentos Then
                    RET(1) = T_Exentos - AcumEx
                    If RET(1) < 0 Then RET(1) = 0
                    RET(3) = T_Exentos
                Else
                    RET(3) = AcumEx + RET(3)
                End If

            End If
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same computation as SUB_DESCANSO_, except that the nExentos argument is ignored. It is
    ''' recomputed from Dias, so the cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim VSD As CLS_TRABAJADORc
            Dim VSP As CLS_PERIODO
            Dim SM_Diario2 As Double
            Dim T_Exentos As Double
            Dim RET(4) As Double
            VSD = mTRABAJADOR
            VSP = mPERIODO
            If Dias > 0 Then
                SM_Diario2 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole count: 2.5 gives 3 and 2 gives 2. Dias is converted to
                ' Decimal for Decimal.Truncate.
                nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                T_Exentos = SM_Diario2 * 5 * nExentos
                RET(0) = VSD.SueldoDiario * 2 * Dias
                If VSD.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RET(1) = RET(0)
                    RET(3) = RET(0)
                Else
                    If RET(0) / 2 <= T_Exentos Then
                        RET(1) = RET(0) / 2
                        RET(2) = RET(0) / 2
                        RET(3) = RET(0) / 2
                    Else
                        RET(1) = T_Exentos
                        RET(2) = RET(0) - T_Exentos
                        RET(3) = T_Exentos
                    End If
                End If

                If AcumEx + RET(3) > T_Exentos Then
                    RET(1) = T_Exentos - AcumEx
                    If RET(1) < 0 Then RET(1) = 0
                    RET(3) = T_Exentos
                Else
                    RET(3) = AcumEx + RET(3)
                End If

            End If
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is replaced by Cap1; otherwise the Total already on the item is kept.
    ''' The amount is fully taxable. Because PGR1 is added to rather than assigned, each call adds
    ''' the amount again.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when item 10C is captured; otherwise the item and the accumulators are left
    ''' untouched. Total is Cap1 × (SueldoDiario / 7) × 2. Example: Cap1 3 and SueldoDiario 350 give
    ''' 3 × 50 × 2 = 300.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim VS As CLS_TRABAJADORc
                With mCONCEPTOS
                    VS = mTRABAJADOR
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (VS.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        ' AplicaUma must equal the exact string "SI" to select UMA_Diario. Diario,
                        ' at five times that base, is the exempt cap.
                        Dim SalMin_ As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Diario As Double = SalMin_ * 5

                        If .Item("10C").Total = 0 Then
                            'do nothing
                        Else
                            Dim Exento As Double
                            ' A worker at or below the base gets the whole amount exempt. This
                            ' branch skips the check against items 10, 17 and 18 further down.
                            If VS.SueldoDiario <= SalMin_ Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' Half the total is exempt up to Diario. Example: base 100 gives
                                ' Diario 500; a Total of 1200 has half 600, so Exento is 500 and
                                ' Gravado is 700.
                                If .Item("10C").Total / 2 <= Diario Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = Diario
                                    .Item("10C").Gravado = .Item("10C").Total - Diario
                                End If
                                ' Reads exempt amounts that other functions set on items 10, 17
                                ' and 18. If their sum is at or below Diario, 10C keeps the exempt
                                ' amount set just above.
                                Exento = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If Exento > Diario Then
                                    ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total
                                End If
                            End If
                            ' Both EX10 and EXEN accumulate, so they must be reset by the caller's
                            ' flow before a new worker is processed.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles: captured Cap1 replaces Total, the amount is added into
    ''' PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for workers whose trimmed ClaveCompania is 001 through 005; for any other company the
    ''' function resets Total to 0 and leaves Exento and Gravado as they were. This function does
    ''' not add into PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim VSP As CLS_PERIODO = mPERIODO
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim Total_Diario_13 As Double
                Dim CdPeriodo As Integer
                Dim undt As Double
                Dim Porc As Double
                Dim DT As Double
                Dim DC As Double = 0
                Dim DA As Double = 0
                Total_Diario_13 = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                CdPeriodo = VSP.Dias
                Dim CONCEPTO As Double = 0
                Dim capturado As Boolean = False
                .Item("13").Total = CONCEPTO
                ' The input decides the path. Captured with a nonzero Cap1 uses Cap1 as the
                ' amount. Captured with Cap1 zero computes the amount only when Cap3 equals 1, and
                ' otherwise sets 0. Not captured always computes.
                If VSD.ClaveCompania.Trim = "001" Or VSD.ClaveCompania.Trim = "002" Or VSD.ClaveCompania.Trim = "003" Or VSD.ClaveCompania.Trim = "004" Or VSD.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            CONCEPTO = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                capturado = True
                            Else
                                CONCEPTO = 0
                                mCONCEPTOS.Item("13").Total = CONCEPTO
                            End If
                        End If
                    Else
                        capturado = True
                    End If
                    If capturado Then
                        Dim RowsC() As DataRow
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays well formed. Only the first matching row is read.
                        RowsC = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & VSD.Clave.Trim.Replace("'", "''") & "'")
                        Dim compEJE As Boolean = False
                        If RowsC.Length > 0 Then
                            ' A DBNull flag or a missing row both count as False, so nothing is
                            ' computed.
                            compEJE = IIf(Not IsDBNull(RowsC(0)("COMP_EJECUTIVA")), RowsC(0)("COMP_EJECUTIVA"), False)
                        End If
                        If compEJE Then
                            ' InStr here is a plain substring test on the parameter strings. A
                            ' nonzero position exits early, leaving Total at 0 and Exento and
                            ' Gravado untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, VSD.ClaveDepartamento.Trim) Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, VSD.ClavePuesto.Trim) Then
                                Exit Function
                            End If

                            DT = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            ' The effective day count is DVIG + DVAC + DIASC + DPEND − DAUS +
                            ' DIASO, floored at 0 below.
                            DC = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            DA = .Item("DAUS").Total
                            DT = .Item("DVIG").Total + DC - DA
                            DT += .Item("DIASO").Total
                            If DT <= 0 Then
                                DT = 0
                            End If
                            Porc = 0.13
                            ' The factors of 30 cancel, so the cap is base × 10 × 0.13 × DT.
                            ' Example: base 100 and DT 15 give a cap of 1950. A SueldoDiario of
                            ' 1200 gives 1200 × 0.13 × 15 = 2340, which is cut to 1950.
                            undt = Total_Diario_13 * 10 * 30 * 0.13 / 30 * DT
                            CONCEPTO = VSD.SueldoDiario * 0.13 * DT
                            If CONCEPTO > undt Then
                                CONCEPTO = undt
                            End If
                            ' The computed amount is kept in Cap2 as well as in Total.
                            .Item("13").Cap2 = CONCEPTO
                            .Item("13").Total = CONCEPTO
                        End If
                    End If
                    ' The amount is fully taxable. CONCEPTO equals Total on every path that
                    ' reaches here.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = CONCEPTO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_12_COMPENSACION_SALARIO_ for item 13A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a nonzero Cap1 rather than Capturado to decide whether to replace Total. A zero Cap1
    ''' keeps the existing Total, which is still added into PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both branches yield Cap1 × SueldoDiario × 2, since a zero Cap1 gives 0 either way. Cap2 is
    ''' then added as a fixed amount. Example: Cap1 2, SueldoDiario 400 and Cap2 50 give 1650.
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
    ''' When captured, a nonzero Cap1 is a day count priced at SueldoDiario; otherwise Cap2 is taken
    ''' as the amount. The result is fully exempt and is not added into PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * VSD.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is added on top of Total whether or not the item is captured. When it is not captured,
    ''' Total carries its prior value into the sum.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_16A_COMPENSACION_GRATIFICACION_ for item 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-plus-Cap2 rule as 16A, but not added into PGR1, and fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 × SueldoDiario × 2 + Cap2, added into PGR1. Half of Total is exempt, capped at
    ''' 5 times the base when Cap1 is under 2 and 10 times otherwise. Example: base 100, Cap1 3,
    ''' SueldoDiario 400 and Cap2 0 give a Total of 2400. Half is 1200, above the cap of 1000, so
    ''' Exento is 1000 and Gravado is 1400. EX17 is assigned rather than accumulated. The Exento
    ''' feeds p_10C.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim SM_Diario As Double
                Dim VSP As CLS_PERIODO = mPERIODO
                SM_Diario = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * VSD.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > SM_Diario * 5 Then
                        .Item("17").Exento = SM_Diario * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > SM_Diario * 10 Then
                        .Item("17").Exento = SM_Diario * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ for item 18, with the same caps. It assigns EX18, and its
    ''' Exento is also read by p_10C.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim SM_Diario As Double
                Dim VSP As CLS_PERIODO = mPERIODO
                SM_Diario = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = .Item("18").Cap1 * VSD.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > SM_Diario * 5 Then
                        .Item("18").Exento = SM_Diario * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > SM_Diario * 10 Then
                        .Item("18").Exento = SM_Diario * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nothing is computed unless Cap1 or Cap2 is nonzero or the item is captured. A captured item
    ''' with both values at zero is left unchanged.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim VSD As CLS_TRABAJADORc
            Dim VSP As CLS_PERIODO
            Dim SM_Diario As Double
            VSD = mTRABAJADOR
            VSP = mPERIODO
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' A nonzero Cap2 takes precedence and skips the exclusion and rest-day checks
                    ' below. The exempt cap is one base per unit of Cap2.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * VSD.SueldoDiario * gPARAMS02.PrimaDominical
                        SM_Diario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > SM_Diario * .Item("19").Cap2 Then
                            .Item("EX19").Total = SM_Diario * .Item("19").Cap2
                            .Item("19").Exento = SM_Diario * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' The key is wrapped in commas so it matches only a whole entry of a
                            ' comma-delimited list. For example, ",1," does not match inside
                            ' ",10,". An excluded worker has Capturado reset to False and gets no
                            ' amounts.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & VSD.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False : Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & VSD.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False : Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & VSD.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False : Exit Function
                            End If

                            ' Workers whose first or second rest day is the exact string "DOMINGO"
                            ' are excluded the same way.
                            If VSD.Descanso1.Trim = "DOMINGO" Or VSD.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Example: Cap1 2, SueldoDiario 500, PrimaDominical 0.25 and base 100.
                            ' Total is 250 and the cap is 200, so Exento and EX19 are 200 and
                            ' Gravado is 50.
                            .Item("19").Total = .Item("19").Cap1 * VSD.SueldoDiario * gPARAMS02.PrimaDominical
                            SM_Diario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > SM_Diario * .Item("19").Cap1 Then
                                .Item("EX19").Total = SM_Diario * .Item("19").Cap1
                                .Item("19").Exento = SM_Diario * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
End Class
