' Computes pay concepts for one worker and period, splitting each into Total, Exento and Gravado
' on entries of a shared concept collection keyed by short codes. Most public methods take
' captured inputs (Capturado, Cap1, Cap2) from their own entry, set Total, and usually add it to
' the running "PGR1" entry, keeping Gravado = Total - Exento. Exempt caps come from gPARAMS02,
' choosing UMA_Diario or SalarioMinimoDf by a per-entry flag. p_10C reads the Exento values of
' "10", "17" and "18" and adds into "EX10" and "EXEN", so those entries must be computed before it
' runs. The two private helpers return a five-slot array instead of writing to the collection.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO
    ''' <summary>
    ''' Result slots: 0 is gross (SueldoDiario * 2 * Dias), 1 is exempt, 2 is taxed, and 3 is the
    ''' running exempt total including AcumEx. Slot 4 is never written. The cap is daily base * 5 *
    ''' nExentos. Example with base 100, nExentos 1, SueldoDiario 300 (above SalarioMinimoDf) and
    ''' Dias 1: cap 500, gross 600, half 300 fits, so slots 1, 2 and 3 are 300. With AcumEx 400, 700
    ''' exceeds 500, so slot 1 becomes 100, slot 2 500 and slot 3 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim exento, gravado As Double, TRAB As CLS_TRABAJADORc, PERIODO As CLS_PERIODO
        Dim DESCANSO(0 To 4) As Double
        Try
            TRAB = mTRABAJADOR
            PERIODO = mPERIODO
            ' With Dias zero or negative, the array is returned with every slot 0.
            If Dias > 0 Then
                ' IIf evaluates both parameters before choosing, so both must be readable even
                ' though only one is used.
                exento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                exento = exento * 5 * nExentos
                DESCANSO(0) = (TRAB.SueldoDiario * 2) * Dias
                ' The low-wage test always compares against SalarioMinimoDf, even when ExentoUMA
                ' selects UMA_Diario for the cap. In this branch the whole gross is exempt and
                ' slot 2 stays 0.
                If TRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DESCANSO(1) = DESCANSO(0)
                    DESCANSO(3) = DESCANSO(0)
                Else
                    ' Half of the gross is exempt up to the cap and the other half is taxed. Above
                    ' the cap, everything beyond it is taxed.
                    If DESCANSO(0) / 2 <= exento Then
                        DESCANSO(1) = DESCANSO(0) / 2
                        DESCANSO(2) = DESCANSO(0) / 2
                        DESCANSO(3) = DESCANSO(0) / 2
                    Else
                        DESCANSO(1) = exento
                        DESCANSO(2) = DESCANSO(0) - exento
                        DESCANSO(3) = exento
                    End If
                End If
                ' AcumEx is the exempt amount earlier items already used. Slot 1 shrinks to the
                ' room left under the cap, never below 0, and slot 3 stops at the cap. Slot 2 is
                ' raised by the amount removed from slot 1.
                If AcumEx + DESCANSO(3) > exento Then
                    DESCANSO(1) = exento - AcumEx
                    If DESCANSO(1) < 0 Then DESCANSO(1) = 0
                    DESCANSO(2) = DESCANSO(0) - DESCANSO(1)
                    DESCANSO(3) = exento
                Else
                    DESCANSO(3) = AcumEx + DESCANSO(3)
                End If
            End If
            ' If an exception is caught, this assignment is skipped and the function returns
            ' Nothing after the message box.
            SUB_DESCANSO_ = DESCANSO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the passed nExentos is ignored and replaced by Dias
    ''' rounded up to a whole number.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim exento, gravado As Double, TRAB As CLS_TRABAJADORc, PERIODO As CLS_PERIODO
        Dim FESTIVO(0 To 4) As Double
        Try
            TRAB = mTRABAJADOR
            PERIODO = mPERIODO
            If Dias > 0 Then
                exento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The fractional part decides rounding up. Dias 2 gives 2, and Dias 2.25 gives 3,
                ' so the cap becomes base * 5 * 3.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                exento = exento * 5 * nExentos
                FESTIVO(0) = (TRAB.SueldoDiario * 2) * Dias
                ' As in SUB_DESCANSO_, the comparison is against SalarioMinimoDf regardless of
                ' ExentoUMA.
                If TRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    FESTIVO(1) = FESTIVO(0)
                    FESTIVO(3) = FESTIVO(0)
                Else
                    If FESTIVO(0) / 2 <= exento Then
                        FESTIVO(1) = FESTIVO(0) / 2
                        FESTIVO(2) = FESTIVO(0) / 2
                        FESTIVO(3) = FESTIVO(0) / 2
                    Else
                        FESTIVO(1) = exento
                        FESTIVO(2) = FESTIVO(0) - exento
                        FESTIVO(3) = exento
                    End If
                End If
                ' Same accumulated-cap adjustment as in SUB_DESCANSO_, using the cap derived from
                ' the rounded-up day count.
                If AcumEx + FESTIVO(3) > exento Then
                    FESTIVO(1) = exento - AcumEx
                    If FESTIVO(1) < 0 Then FESTIVO(1) = 0
                    FESTIVO(2) = FESTIVO(0) - FESTIVO(1)
                    FESTIVO(3) = exento
                Else
                    FESTIVO(3) = AcumEx + FESTIVO(3)
                End If
            End If
            SUB_FESTIVO_ = FESTIVO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is replaced by Cap1 only when captured, otherwise the existing Total is kept. Because
    ''' PGR1 is added to rather than set, calling this twice for one worker counts the amount twice.
    ''' The whole amount is taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim porcentaje, porexento, monto, dias, subsidio, dhoy, datraerperiodo, datraersemana, acumtira() As Double, exento, ExentoAcumulado, ExentoReforma As Double
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only for captured entries, and Total is not added to PGR1. Total = Cap1 * (SueldoDiario
    ''' / 7) * 2. Example: Cap1 3 and SueldoDiario 700 give 3 * 100 * 2 = 600. With base 100, EXEME
    ''' is 500 and the half (300) is under it, so Exento 300 and Gravado 300, before the check
    ''' against other exempt entries.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim porcentaje, porexento, monto, dias As Double, Trab As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, IMSSDIARIO As Double, EXE, EXEME As Double
        Try
            PERIODO = mPERIODO
            With mCONCEPTOS
                Trab = mTRABAJADOR
                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (Trab.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma is compared as the string "SI". Any other value, including
                    ' different case, selects SalarioMinimoDf.
                    IMSSDIARIO = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    EXEME = IMSSDIARIO * 5
                    ' A zero Total leaves Exento and Gravado at 0 and skips the EX10 and EXEN
                    ' accumulators.
                    If .Item("10C").Total <> 0 Then
                        ' The low-wage test here uses the chosen base (IMSSDIARIO), unlike the
                        ' private helpers, which always use SalarioMinimoDf.
                        If Trab.SueldoDiario <= IMSSDIARIO Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= EXEME Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = EXEME
                                .Item("10C").Gravado = .Item("10C").Total - EXEME
                            End If
                            ' Entries "10", "17" and "18" must already hold their Exento for this
                            ' period. When their sum exceeds EXEME, the difference assigned is
                            ' negative, so the clamp below sets Exento to 0 and the whole Total
                            ' becomes taxed. When the sum is at or below EXEME, the split above
                            ' stands.
                            EXE = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If EXE > EXEME Then .Item("10C").Exento = EXEME - EXE
                            If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        End If
                        ' These accumulators are added to, not set, so they collect exempt amounts
                        ' from every method that feeds them in this pass.
                        .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento
                        Exit Function
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-and-accumulate pattern as p_10A_HorasDobles: Cap1 replaces Total only when
    ''' captured, Total is added to PGR1, and everything is taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim monto, porexento, exento, porcentaje, dias, cuota As Double, tope, tope2, PorcentajeTope, porcentajeTope2, MaximoPeriodo, ANT, dv, diasimss As Double, ANTIGÜEDAD As Integer
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Capturado = True Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets Total to 0, then takes Cap1 when captured and nonzero. When not captured, or captured
    ''' with Cap1 0 and Cap3 1, it derives the amount from the worker's extra data. A captured zero
    ''' Cap1 with any other Cap3 leaves 0. The result is fully taxed and is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim PERIODO As CLS_PERIODO, TRAB As CLS_TRABAJADORc, mCONCEPTO As CLS_CONCEPTO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, dias As Integer, MONTO As Double, MONTOMAX As Double
        Dim UMA As Double, DIA As Double, IMSS As Double, s, es As Double, ua As String, ub As String
        Dim VALORetiro As Double = 0, VALORAusensia As Double = 0, lAuscenias As Boolean = False
        Try
            PERIODO = mPERIODO
            TRAB = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' UMA here holds whichever base AplicaUma selects, so with "SI" missing it is
            ' SalarioMinimoDf.
            UMA = IIf(CONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            dias = PERIODO.Dias
            MONTO = 0
            CONCEPTOS("13").Total = MONTO
            If mCONCEPTOS.Item("13").Capturado = True Then
                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    MONTO = mCONCEPTOS.Item("13").Total
                Else
                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                        lAuscenias = True
                    Else
                        MONTO = 0
                        mCONCEPTOS.Item("13").Total = MONTO
                    End If
                End If
            Else
                lAuscenias = True
            End If
            If lAuscenias = True Then
                ' The first row matching the worker's trimmed Clave decides eligibility. No row,
                ' or a DBNull COMP_EJECUTIVA, leaves sCE False and the amount 0.
                Dim SELDATOSEXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim & "'")
                Dim sCE As Boolean = False
                If SELDATOSEXTRAS.Length > 0 Then
                    sCE = IIf(Not IsDBNull(SELDATOSEXTRAS(0).Item("COMP_EJECUTIVA")), SELDATOSEXTRAS(0).Item("COMP_EJECUTIVA"), False)
                End If
                If sCE Then

                    ' These lists are searched as plain substrings with no comma delimiters,
                    ' unlike p_19, so any code contained in the parameter text matches. Exiting
                    ' here leaves Total at the 0 set above and does not touch Exento or Gravado.
                    If InStr(gPARAMS02.NoPagaFondoDepto, TRAB.ClaveDepartamento.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, TRAB.ClavePuesto.Trim) <> 0 Then Exit Function

                    s = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total
                    VALORetiro = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPEND").Total
                    VALORAusensia = CONCEPTOS("DAUS").Total

                    ' Day count: DVIG + DVAC + DIASC + DPEND - DAUS + DIASO, floored at 0 below.
                    ' The value of s computed just above is overwritten here.
                    s = CONCEPTOS("DVIG").Total + VALORetiro - VALORAusensia
                    s = s + CONCEPTOS("DIASO").Total
                    If s <= 0 Then s = 0

                    DIA = 0.13
                    ' The * 30 and / 30 cancel, so the ceiling is UMA * 10 * 0.13 per day.
                    ' Example: UMA 100, s 15 gives 1950. With SueldoDiario 1500, MONTO 2925 is cut
                    ' to 1950.
                    MONTOMAX = UMA * 10 * 30 * 0.13 / 30 * s

                    MONTO = TRAB.SueldoDiario * 0.13 * s
                    If MONTO > MONTOMAX Then MONTO = MONTOMAX
                    ' Cap2 is overwritten with the computed amount, so any value captured there is
                    ' lost.
                    CONCEPTOS("13").Cap2 = MONTO
                    CONCEPTOS("13").Total = MONTO
                End If
            End If
            ' Reached on all paths except the early exits, so Gravado always equals MONTO, which
            ' is 0 when nothing was derived.
            CONCEPTOS("13").Exento = 0
            CONCEPTOS("13").Gravado = MONTO
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-and-accumulate pattern as p_10A_HorasDobles for entry "13A", fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is replaced only when Cap1 is nonzero, regardless of Capturado. A zero Cap1 keeps the
    ''' prior Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim P1, p2 As Double, PERIODO As CLS_PERIODO
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both branches come to Cap1 * SueldoDiario * 2, since a zero Cap1 gives 0 either way. Cap2 is
    ''' then added as a flat amount. Example: Cap1 2, SueldoDiario 300, Cap2 50 gives 1250, all
    ''' taxed and not added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias, asistencias, faltas, dobles, diasimss, salariodiario, sueldosemanal As Double, Trab As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is days at SueldoDiario, falling back to Cap2 as an amount when Cap1 is
    ''' 0. When not captured, Total is kept. The whole Total is exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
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
    ''' Cap1 replaces Total only when captured, but Cap2 is always added. When not captured, Cap2 is
    ''' stacked on whatever Total already holds before it goes into PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado = True Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total = .Item("16A").Total + .Item("16A").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same Cap1-plus-Cap2 pattern as p_16A_COMPENSACION_GRATIFICACION_ for entry "16B", fully
    ''' taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total = .Item("16B").Total + .Item("16B").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same Cap1-plus-Cap2 pattern as p_16A_COMPENSACION_GRATIFICACION_ for entry "17B", fully
    ''' taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total = .Item("17B").Total + .Item("17B").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total = Cap1 * SueldoDiario * 2 + Cap2, computed whether or not the entry is captured. Half
    ''' of Total is exempt, capped at base * 5 when Cap1 is under 2 and at base * 10 otherwise.
    ''' Example with base 100 and SueldoDiario 800: Cap1 1 gives Total 1600, half 800, Exento 500
    ''' and Gravado 1100. Cap1 3 gives 4800, with Exento capped at 1000.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA, UMADIARIO As Double, PERIODO As CLS_PERIODO
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            UMADIARIO = IIf(CONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            CONCEPTOS("17").Total = (CONCEPTOS("17").Cap1 * TRAB.SueldoDiario * 2) + CONCEPTOS("17").Cap2
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("17").Total
            CONCEPTOS("17").Exento = 0
            If CONCEPTOS("17").Cap1 < 2 Then
                If CONCEPTOS("17").Total / 2 > (UMADIARIO * 5) Then
                    CONCEPTOS("17").Exento = (UMADIARIO * 5)
                Else
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                End If
            Else
                If CONCEPTOS("17").Total / 2 > (UMADIARIO * 10) Then
                    CONCEPTOS("17").Exento = (UMADIARIO * 10)
                Else
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                End If
            End If
            ' EX17 is set, not added to, so it holds only this entry's exempt amount.
            ' p_10C_HORAS_EXTRAS_FIJAS_ reads "17".Exento, which is set just above.
            CONCEPTOS("EX17").Total = CONCEPTOS("17").Exento
            CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same computation as p_17_FESTIVOTRABAJADO_, applied to entry "18" and written to EX18.
    ''' p_10C_HORAS_EXTRAS_FIJAS_ reads the resulting "18".Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA, UMADIARIO As Double, PERIODO As CLS_PERIODO
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            UMADIARIO = IIf(CONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            CONCEPTOS("18").Total = (CONCEPTOS("18").Cap1 * TRAB.SueldoDiario * 2) + CONCEPTOS("18").Cap2
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("18").Total
            CONCEPTOS("18").Exento = 0
            If CONCEPTOS("18").Cap1 < 2 Then
                If CONCEPTOS("18").Total / 2 > (UMADIARIO * 5) Then
                    CONCEPTOS("18").Exento = (UMADIARIO * 5)
                Else
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                End If
            Else
                If CONCEPTOS("18").Total / 2 > (UMADIARIO * 10) Then
                    CONCEPTOS("18").Exento = (UMADIARIO * 10)
                Else
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                End If
            End If
            CONCEPTOS("EX18").Total = CONCEPTOS("18").Exento
            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nothing happens unless Cap1 or Cap2 is nonzero or the entry is captured. A captured entry
    ''' with both at 0 falls through both branches untouched. Cap2 takes priority and bypasses all
    ''' exclusion checks.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO, UMA, UMADIARIO As Double, SQL, DATE1, DATE2, Status As String, Rs As SqlDataReader, Dias, Dias2, tp As Double
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado = True Then
                If CONCEPTOS("19").Cap2 <> 0 Then
                    ' Exempt is up to one base unit per unit of Cap2. Example: Cap2 2,
                    ' SueldoDiario 400, PrimaDominical 0.25 gives Total 200, and the limit 100 * 2
                    ' = 200 is not exceeded, so all 200 is exempt.
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    ' The UMA choice here uses the Exento_UMA property directly as a condition,
                    ' not the AplicaUma "SI" string used by the other methods.
                    UMADIARIO = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS("19").Total > UMADIARIO * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = UMADIARIO * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = UMADIARIO * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                Else
                    If CONCEPTOS("19").Cap1 <> 0 Then
                        ' The code is wrapped in commas before searching, so the parameter lists
                        ' need a leading and trailing comma for the first and last codes to match.
                        ' This avoids partial-code matches.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRAB.TipoTrabajador.Trim & ",") <> 0 Then
                            ' On exclusion, Capturado is cleared and Total, Exento and EX19 keep
                            ' their prior values.
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRAB.ClavePuesto.Trim & ",") <> 0 Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose rest day is literally "DOMINGO" in either slot gets
                        ' nothing on the Cap1 path. Any other spelling or case passes.
                        If TRAB.Descanso1.Trim = "DOMINGO" Or TRAB.Descanso2.Trim = "DOMINGO" Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' Same formula and per-unit exempt limit as the Cap2 branch, using Cap1 as
                        ' the count.
                        CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRAB.SueldoDiario * gPARAMS02.PrimaDominical
                        UMADIARIO = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If CONCEPTOS("19").Total > UMADIARIO * CONCEPTOS("19").Cap1 Then
                            CONCEPTOS("EX19").Total = UMADIARIO * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Exento = UMADIARIO * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        Else
                            CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                            CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
End Class
