' Computes payroll concept amounts for one worker and period, writing Total, Exento and Gravado
' into entries of the shared concept collection keyed by concept code. Each public method reads a
' concept's captured inputs (Capturado, Cap1, Cap2, Cap3) and the worker's daily wage, and several
' add their result into running totals such as PGR1, EX10 and EXEN, so each should run once per
' calculation. Exempt limits are multiples of a daily base from gPARAMS02, UMA_Diario or
' SalarioMinimoDf, picked per concept flag. p_10C reads the exempt amounts of 10, 17 and 18, so it
' must run after them. Errors are shown in a message box and not rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO
    ''' <summary>
    ''' Splits a double-pay amount for Dias days into exempt and taxable parts, capped by 5 daily
    ''' bases per exempt day and by exemption already used (AcumEx); MontoAnterior is not read.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim TOTAL As Double
        Dim TOTAL_GRAVADO As Double
        Dim TOTAL_EXENTO As Double
        Dim DIA_DESCANSO As Double
        Dim Trab As CLS_TRABAJADORc
        Dim Peri As CLS_PERIODO
        Dim EXE_DESCANSO As Double
        Dim EXE_UMA As Double
        Dim EXE As Double
        ' Indexes 0..4: 0 total, 1 exempt, 2 taxable, 3 running exempt including AcumEx; index 4
        ' is never set, and all stay 0 when Dias is not positive.
        Dim Montos(4) As Double

        Try
            Trab = mTRABAJADOR
            Peri = mPERIODO

            If Dias > 0 Then
                ' ExentoUMA picks the base: UMA_Diario when True, otherwise SalarioMinimoDf.
                EXE_UMA = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Cap for the call: base 100 with nExentos 2 gives 100 × 5 × 2 = 1000.
                EXE_DESCANSO = EXE_UMA * 5 * nExentos
                Montos(0) = Trab.SueldoDiario * 2 * Dias
                ' The wage test always uses SalarioMinimoDf, whichever base ExentoUMA chose; a
                ' wage at or below it makes the whole amount exempt and leaves the taxable part at
                ' 0.
                If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                ElseIf (Montos(0) / 2) <= EXE_DESCANSO Then
                    Montos(1) = (Montos(0) / 2)
                    Montos(2) = (Montos(0) / 2)
                    Montos(3) = (Montos(0) / 2)
                Else
                    Montos(1) = EXE_DESCANSO
                    Montos(2) = Montos(0) - EXE_DESCANSO
                    Montos(3) = EXE_DESCANSO
                End If

                ' Clamps against exemptions already taken this period (AcumEx). When the sum would
                ' pass the cap, only the remaining room is exempt, floored at 0, the rest is
                ' taxable, and the accumulated value is capped.
                If AcumEx + Montos(3) > EXE_DESCANSO Then
                    ' Example: cap 500, wage 300, one day gives total 600 and exempt 300; with
                    ' AcumEx 250, 550 passes 500, so exempt becomes 250, taxable 350, running
                    ' exempt 500.
                    Montos(1) = EXE_DESCANSO - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = EXE_DESCANSO
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            ' Dias of zero or less skips all the math and returns the array with every slot at 0.
            Return Montos

        Catch err As Exception
            ' The exception is only shown; no Return follows, so the caller gets Nothing instead
            ' of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the count of exempt days is derived from Dias and the
    ''' nExentos passed in is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim TOTAL As Double
        Dim TOTAL_GRAVADO As Double
        Dim TOTAL_EXENTO As Double
        Dim DIA_DESCANSO As Double
        Dim Trab As CLS_TRABAJADORc
        Dim Peri As CLS_PERIODO
        Dim EXE_DESCANSO As Double
        Dim EXE_UMA As Double
        Dim EXE As Double
        Dim Montos(4) As Double

        Try
            Trab = mTRABAJADOR
            Peri = mPERIODO

            If Dias > 0 Then

                EXE_UMA = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Rounds Dias up to whole days: 2.5 gives 3 and 2 stays 2, so any fraction of a
                ' day earns a full day of cap.
                nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                EXE_DESCANSO = EXE_UMA * 5 * nExentos
                Montos(0) = Trab.SueldoDiario * 2 * Dias
                If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                ElseIf (Montos(0) / 2) <= EXE_DESCANSO Then
                    Montos(1) = (Montos(0) / 2)
                    Montos(2) = (Montos(0) / 2)
                    Montos(3) = (Montos(0) / 2)
                Else
                    Montos(1) = EXE_DESCANSO
                    Montos(2) = Montos(0) - EXE_DESCANSO
                    Montos(3) = EXE_DESCANSO
                End If

                ' Same clamp against AcumEx as in SUB_DESCANSO_: only the room left under the cap
                ' is exempt, floored at 0.
                If AcumEx + Montos(3) > EXE_DESCANSO Then
                    Montos(1) = EXE_DESCANSO - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = EXE_DESCANSO
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            Return Montos

        Catch err As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & err.Message)
        End Try
    End Function
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_10A_HorasDobles
        Try
            With mCONCEPTOS
                ' A captured entry takes Cap1 as its total; otherwise Total keeps whatever value
                ' it already had.
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                ' Adds into PGR1, so a second call in the same calculation counts the amount
                ' twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0 'No hay exento segun catalogo de conceptos
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_10A_HorasDobles : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only for captured entries; uncaptured ones keep their values and add nothing to EX10 or
    ''' EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_10C_HORAS_EXTRAS_FIJAS_
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim Tra As CLS_TRABAJADORc
                    Tra = mTRABAJADOR
                    If .Item("10C").Capturado = True Then
                        ' Cap1 counts units at a seventh of the daily wage, paid double: Cap1 3
                        ' with wage 700 gives 3 × 100 × 2 = 600.
                        .Item("10C").Total = .Item("10C").Cap1 * (Tra.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim UMA As Double
                        ' AplicaUma "SI" selects UMA_Diario; any other text selects
                        ' SalarioMinimoDf.
                        UMA = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim EXE_DIAS As Double
                        EXE_DIAS = UMA * 5
                        ' A zero total leaves Exento and Gravado at 0 and adds nothing to the
                        ' exempt accumulators.
                        If .Item("10C").Total <> 0 Then
                            Dim TxT As Double

                            ' Unlike the helpers above, the wage is compared with the chosen base
                            ' itself, so with AplicaUma "SI" the test is against UMA_Diario.
                            If Tra.SueldoDiario <= UMA Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' With base 100 the cap is 500; a total of 600 has half 300 under
                                ' it, so 300 is exempt and 300 taxable.
                                If .Item("10C").Total / 2 <= EXE_DIAS Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = EXE_DIAS
                                    .Item("10C").Gravado = .Item("10C").Total - EXE_DIAS
                                End If

                                ' Reads exempt amounts already computed for 10, 17 and 18, so
                                ' those must be filled before this runs; if their sum passes the
                                ' cap, none of 10C stays exempt.
                                TxT = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                If TxT > EXE_DIAS Then
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If
                            ' Both accumulators grow by this call's exempt amount, including the
                            ' full total in the low-wage case.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & err.Message)
        End Try
    End Function
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_12_COMPENSACION_SALARIO_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("12").Capturado) Then .Item("12").Total = .Item("12").Cap1
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & err.Message)
        End Try
    End Function
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_13_COMPENSACION_EJECUTIVA_
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim UMA As Double
                        UMA = CDbl(IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim cDIAS As Integer
                        ' Not read by the calculation below; days come from the concept totals
                        ' instead.
                        cDIAS = mPERIODO.Dias
                        Dim sdoDiario As Double
                        Dim PGR1Dms As Double
                        Dim dm As Double

                        sdoDiario = 0
                        ' Resets Total to 0 before any branch, so companies outside the list and
                        ' early exits end with a zero total.
                        .Item("13").Total = sdoDiario

                        ' Only these five company keys are processed; other workers keep the zero
                        ' total and their Exento and Gravado are left untouched.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" _
                        Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                            Dim CompEj As Boolean = False

                            ' Captured with Cap1 set uses Cap1 directly; captured with Cap1 0
                            ' computes only when Cap3 is 1, else stays 0; not captured always
                            ' computes.
                            If (mCONCEPTOS("13").Capturado = True) Then
                                If (mCONCEPTOS("13").Cap1 <> 0) Then
                                    mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                                    sdoDiario = mCONCEPTOS("13").Total
                                Else
                                    If (mCONCEPTOS("13").Cap3 = 1) Then
                                        CompEj = True
                                    Else
                                        sdoDiario = 0
                                        mCONCEPTOS("13").Total = sdoDiario
                                    End If
                                End If
                            Else
                                CompEj = True
                            End If

                            If (CompEj = True) Then
                                Dim oDatos() As DataRow
                                ' Quotes in the worker key are doubled so the DataTable.Select
                                ' filter string stays valid.
                                oDatos = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim CompEjecutivaTR As Boolean = False
                                If oDatos.Length > 0 Then
                                    ' A missing row or a DBNull flag counts as False, which skips
                                    ' the computed amount.
                                    CompEjecutivaTR = IIf(Not IsDBNull(oDatos(0).Item("COMP_EJECUTIVA")), oDatos(0).Item("COMP_EJECUTIVA"), False)
                                End If
                                If CompEjecutivaTR Then
                                    ' Both the list and the key are wrapped in commas with spaces
                                    ' removed from the list, so "A, B" matches department B but
                                    ' not a key that is only part of one entry.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                        ' Leaving here keeps Total at 0 and does not set Exento or
                                        ' Gravado.
                                        Exit Function
                                    End If
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If
                                    PGR1Dms = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                    PGR1Dms = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total 'Sumamos los Permisos, de Ausentismo Posiblemente con G.E (DIASC)
                                    dm = .Item("DAUS").Total 'Sumamos las Licencias medicas
                                    ' The day count ends as DVIG + DVAC + DIASC + DPEND − DAUS +
                                    ' DIASO, and the next check keeps it from going below 0.
                                    PGR1Dms = .Item("DVIG").Total + PGR1Dms - dm
                                    PGR1Dms = PGR1Dms + .Item("DIASO").Total

                                    If PGR1Dms <= 0 Then PGR1Dms = 0
                                    Dim XuXa1 As Double = 0.13
                                    Dim ZZ1 As Double
                                    ' Reduces to base × 1.3 × days: base 100 over 15 days caps at
                                    ' 1950.
                                    ZZ1 = UMA * 10 * 30 * 0.13 / 30 * PGR1Dms
                                    sdoDiario = mTRABAJADOR.SueldoDiario * 0.13 * PGR1Dms
                                    ' Wage 2000 over 15 days gives 2000 × 0.13 × 15 = 3900, which
                                    ' the 1950 cap brings down.
                                    If sdoDiario > ZZ1 Then
                                        sdoDiario = ZZ1
                                    End If
                                    'II.COMPENSACION EJECUTIVA 
                                    mCONCEPTOS("13").Cap2 = sdoDiario
                                    mCONCEPTOS("13").Total = sdoDiario

                                End If
                            End If

                            ' The whole amount is taxable; this amount is not added to PGR1.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = sdoDiario
                        End If
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & err.Message)
        End Try
    End Function
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_13A_COMPENSACION_EJECUTIVA_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("13A").Capturado) Then .Item("13A").Total = .Item("13A").Cap1
                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & err.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_14_COMPENSACION_RENTA_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Any nonzero Cap1 becomes the total whether or not the entry is marked
                    ' captured; a zero Cap1 keeps the earlier total.
                    If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & err.Message)
        End Try
    End Function
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_15_TURNOS_DOBLES_
        Try
            With mCONCEPTOS

                ' Both branches yield Cap1 × 2 × daily wage, and a captured zero Cap1 gives 0
                ' either way.
                If (.Item("15").Capturado) Then
                    If (.Item("15").Cap1 <> 0) Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else 'calculo

                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is a flat extra: Cap1 2 with wage 300 and Cap2 50 gives 1200 + 50 = 1250.
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch err As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & err.Message)
        End Try
    End Function
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16_DEVOLUCION_FONACOT_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured: nonzero Cap1 counts days at the daily wage, else Cap2 is the
                    ' amount; uncaptured keeps the prior total.
                    If (.Item("16").Capturado) Then
                        If (.Item("16").Cap1 <> 0) Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt and is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & err.Message)
        End Try
    End Function
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16A_COMPENSACION_GRATIFICACION_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("16A").Capturado) Then .Item("16A").Total = .Item("16A").Cap1
                    ' Cap2 is added even when the entry is not captured, onto whatever Total
                    ' already holds.
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & err.Message)
        End Try
    End Function
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16B_COMPENSACION_TEMPORAL_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("16B").Capturado) Then .Item("16B").Total = .Item("16B").Cap1
                    .Item("16B").Total += .Item("16B").Cap2
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & err.Message)
        End Try
    End Function
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_17B_FESTIVO_SINDICAL_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("17B").Capturado) Then .Item("17B").Total = .Item("17B").Cap1
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & err.Message)
        End Try
    End Function
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_17_FESTIVOTRABAJADO_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim UMA As Double
                        UMA = CDbl(IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Cap1 days at double wage plus Cap2: Cap1 1, wage 400, Cap2 0 gives 800.
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = 0

                        ' Below 2 days the exempt cap is 5 bases, otherwise 10; with base 70 and
                        ' total 800, half is 400, so 350 is exempt and 450 taxable.
                        If mCONCEPTOS.Item("17").Cap1 < 2 Then
                            mCONCEPTOS.Item("17").Exento = IIf(mCONCEPTOS.Item("17").Total / 2 > (UMA * 5), UMA * 5, mCONCEPTOS.Item("17").Total / 2)
                        Else
                            mCONCEPTOS.Item("17").Exento = IIf(mCONCEPTOS.Item("17").Total / 2 > (UMA * 10), UMA * 10, mCONCEPTOS.Item("17").Total / 2)
                        End If

                        ' EX17 is assigned, not added to, so it holds only this call's exempt
                        ' amount; p_10C reads this exempt value.
                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                    End With
                End With
            End With

        Catch err As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & err.Message)
        End Try
    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_18_DESCANSOTRABAJADO_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim UMA As Double
                        UMA = CDbl(IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Same formula and caps as concept 17, applied to concept 18 and stored in
                        ' EX18.
                        mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("18").Cap2
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("18").Total
                        mCONCEPTOS.Item("18").Exento = 0

                        If mCONCEPTOS.Item("18").Cap1 < 2 Then
                            mCONCEPTOS.Item("18").Exento = IIf(mCONCEPTOS.Item("18").Total / 2 > (UMA * 5), UMA * 5, mCONCEPTOS.Item("18").Total / 2)
                        Else
                            mCONCEPTOS.Item("18").Exento = IIf(mCONCEPTOS.Item("18").Total / 2 > (UMA * 10), UMA * 10, mCONCEPTOS.Item("18").Total / 2)
                        End If

                        mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Exento
                        mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                    End With

                End With
            End With
        Catch err As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & err.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_19_PRIMA_DOMINICAL_
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Nothing changes unless Cap1 or Cap2 is nonzero or the entry is captured;
                        ' a captured entry with both at 0 matches neither branch below.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            If .Item("19").Cap2 <> 0 Then
                                'PRIMA DOMINICAL CON CAPTURA   
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim UMA As Double
                                ' Here the base choice uses the Boolean Exento_UMA, not the
                                ' AplicaUma text used by other concepts.
                                UMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                ' Exempt is capped at one base per day: Cap2 2, wage 500, factor
                                ' 0.25 gives 250; base 100 caps exempt at 200, leaving 50 taxable.
                                If .Item("19").Total > UMA * .Item("19").Cap2 Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap2
                                    .Item("19").Exento = UMA * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then
                                'PRIMA DOMINICAL CON CLASIFICADOR
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    ' Each exclusion clears Capturado and leaves before Total,
                                    ' Exento or EX19 are touched.
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' Workers whose first or second rest day is "DOMINGO" get nothing
                                ' from the Cap1 path.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim UMA As Double
                                UMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                ' Same cap as the Cap2 path, one base per Cap1 day, with EX19 set
                                ' to the exempt amount.
                                If .Item("19").Total > UMA * .Item("19").Cap1 Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap1
                                    .Item("19").Exento = UMA * .Item("19").Cap1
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
        Catch err As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & err.Message)
        End Try
    End Function
End Class
