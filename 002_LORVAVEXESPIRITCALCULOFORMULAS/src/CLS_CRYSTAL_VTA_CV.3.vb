' Computes payroll perception concepts for one worker and period. Each method reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from one concept in the shared collection and writes that
' concept's Total, Exento and Gravado. Exempt amounts are capped using a daily base chosen between
' gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf. Several methods also add into shared
' accumulator concepts (PGR1, EX10, EXEN) with +=, so each should run once per calculation, after
' the concepts it reads (10, 17 and 18 for 10C; the day counters for 13) are filled. Errors are
' caught per method and shown in a message box, and fields already written stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.v5
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Disable Warning IDE1006 ' Estilos de nombres
    ''' <summary>
    ''' Splits doubled pay for Dias days into an array: slot 0 is the total, 1 the exempt amount for
    ''' this call, 2 the taxable part and 3 the running exempt sum including AcumEx. The exempt cap
    ''' is five times the chosen daily base times nExentos. With Dias at or below zero the array is
    ''' returned all zeros. After an exception the message is shown and the function returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal Dias As Double,
        ByVal MontoAnterior As Double,
        ByVal nExentos As Double,
        ByVal AcumEx As Double,
        ByVal ExentoUMA As Boolean) As Double()
#Enable Warning IDE1006 ' Estilos de nombres
        Try
            Dim mT As CLS_TRABAJADORc, mP As CLS_PERIODO, Exento As Double
            Dim OutP(4) As Double
            mT = mTRABAJADOR : mP = mPERIODO
            If Dias > 0 Then
                ' IIf evaluates both parameter values before choosing: ExentoUMA selects the daily
                ' UMA, otherwise the minimum wage is used.
                Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Exento = (Exento * 5) * nExentos
                ' Pay for these days is doubled: SueldoDiario 300 and Dias 1 give OutP(0) = 600.
                OutP(0) = (mT.SueldoDiario * 2) * Dias
                ' This test always uses SalarioMinimoDf, whatever base ExentoUMA chose. Workers at
                ' or below it get the whole amount exempt and slot 2 stays 0.
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    OutP(1) = OutP(0) : OutP(3) = OutP(0)
                Else
                    ' Half of the doubled pay is exempt up to the cap. With a base of 100 and
                    ' nExentos 1 the cap is 500, so 600 splits 300 exempt and 300 taxable. With
                    ' OutP(0) at 1200 the split is 500 exempt and 700 taxable.
                    If OutP(0) / 2 <= Exento Then
                        OutP(1) = OutP(0) / 2 : OutP(2) = OutP(0) / 2 : OutP(3) = OutP(0) / 2
                    Else
                        OutP(1) = Exento : OutP(2) = OutP(0) - Exento : OutP(3) = Exento
                    End If
                End If
                ' Applies the cap across earlier calls. With AcumEx 400 and 300 more, the sum 700
                ' exceeds 500, so this call's exempt part drops to 100 (never below 0) and the
                ' running sum becomes 500. Only slots 1 and 3 change here.
                If (AcumEx + OutP(3)) > Exento Then
                    OutP(1) = Exento - AcumEx : If OutP(1) < 0 Then OutP(1) = 0
                    OutP(3) = Exento
                Else
                    OutP(3) = (AcumEx + OutP(3))
                End If
            End If
            Return OutP
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

#Disable Warning IDE1006 ' Estilos de nombres
    ''' <summary>
    ''' Follows the same split as SUB_DESCANSO_, but the cap multiplier comes from Dias rather than
    ''' from the nExentos argument. The fallback on error is also the same.
    ''' </summary>
    Private Function SUB_FESTIVO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal Dias As Double,
        ByVal MontoAnterior As Double,
        ByVal nExentos As Double,
        ByVal AcumEx As Double,
        ByVal ExentoUMA As Boolean) As Double()
#Enable Warning IDE1006 ' Estilos de nombres
        Try
            Dim mT As CLS_TRABAJADORc, mP As CLS_PERIODO, Exento As Double
            Dim OutP(4) As Double
            mT = mTRABAJADOR : mP = mPERIODO
            If Dias > 0 Then
                Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds the day count up to whole days for the cap: Dias 2.5 gives 3, and Dias 2
                ' gives 2. Any value passed in nExentos is discarded.
                nExentos = IIf((Dias - Decimal.Truncate(Dias) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Exento = (Exento * 5) * nExentos
                OutP(0) = (mT.SueldoDiario * 2) * Dias
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    OutP(1) = OutP(0) : OutP(3) = OutP(0)
                Else
                    If OutP(0) / 2 <= Exento Then
                        OutP(1) = OutP(0) / 2 : OutP(2) = OutP(0) / 2 : OutP(3) = OutP(0) / 2
                    Else
                        OutP(1) = Exento : OutP(2) = OutP(0) - Exento : OutP(3) = Exento
                    End If
                End If
                If (AcumEx + OutP(3)) > Exento Then
                    OutP(1) = Exento - AcumEx : If OutP(1) < 0 Then OutP(1) = 0
                    OutP(3) = Exento
                Else
                    OutP(3) = (AcumEx + OutP(3))
                End If
            End If
            Return OutP
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''PERCEPCIONES
    Function p_10A_HorasDobles(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uses the captured amount only when the concept is marked captured; otherwise the
        ' existing Total is kept. Either way Total is added to PGR1 and is fully taxable, so a
        ' second call would add it to PGR1 again.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Does nothing unless 10C is captured. The amount is Cap1 × (SueldoDiario / 7) × 2: Cap1 3
        ' with SueldoDiario 700 gives 600. This concept is not added to PGR1.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("10C").Capturado = True Then
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0
                            Dim mUMA As Double, mUMA2 As Double
                            mUMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mUMA2 = mUMA * 5
                            Dim EXENTO17a19 As Double
                            If .Item("10C").Total <> 0 Then
                                ' Here the low-salary test compares against the selected base
                                ' mUMA, not the minimum wage. A salary at or below it makes the
                                ' whole amount exempt and skips the combined check below.
                                If mTRABAJADOR.SueldoDiario <= mUMA Then
                                    .Item("10C").Exento = .Item("10C").Total : .Item("10C").Gravado = 0
                                Else
                                    ' Half is exempt up to five times the base. With mUMA 100, a
                                    ' Total of 600 gives 300 exempt and 300 taxable, and a Total
                                    ' of 1200 gives 500 exempt and 700 taxable.
                                    If (.Item("10C").Total / 2) <= mUMA2 Then
                                        .Item("10C").Exento = (.Item("10C").Total / 2) : .Item("10C").Gravado = (.Item("10C").Total / 2)
                                    Else
                                        .Item("10C").Exento = mUMA2 : .Item("10C").Gravado = .Item("10C").Total - mUMA2
                                    End If
                                    ' Reads the exempt amounts already set on concepts 10, 17 and
                                    ' 18, so those must be computed first. If their sum exceeds
                                    ' five times the base, 10C becomes fully taxable.
                                    EXENTO17a19 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                    If EXENTO17a19 > mUMA2 Then
                                        .Item("10C").Exento = 0 : .Item("10C").Gravado = .Item("10C").Total
                                    End If
                                End If
                                ' Adds to the running accumulators, so repeated calls within one
                                ' calculation add the exemption more than once.
                                .Item("EX10").Total += .Item("10C").Exento
                                .Item("EXEN").Total += .Item("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    Function p_12_COMPENSACION_SALARIO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as 10A: the captured Cap1 replaces Total, Total is added to PGR1, and
        ' everything is taxable.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Capturado = True Then
                        .Item("12").Total = .Item("12").Cap1
                    End If
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    Function p_13_COMPENSACION_EJECUTIVA_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim PrimaVacaD As Double = 0 : Dim NumMeses As Double = 0
        Dim PD As Boolean = False
        Dim HCapturadas As Boolean = False
        Try
            With mPERIODO
                With mTRABAJADOR
                    ' The base is chosen by the concept's AplicaUma text, where "SI" selects the
                    ' daily UMA.
                    Dim mUMA As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Dias As Integer = mPERIODO.Dias
                    Dim Meses As Double = 0 : Dim Exento As Double, DiasbASE1 As Double
                    Dim Sueldos As Double = 0
                    ' Total is reset to 0 before the company test, so workers outside companies
                    ' 001 to 005 end with 13 at zero and unchanged Exento and Gravado.
                    mCONCEPTOS.Item("13").Total = Sueldos
                    If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then
                        ' A nonzero captured Cap1 is used as the amount. A captured zero with Cap3
                        ' = 1, or no capture at all, switches to the computed amount. Any other
                        ' captured zero leaves the amount at 0.
                        If mCONCEPTOS.Item("13").Capturado = True Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                Sueldos = mCONCEPTOS.Item("13").Total
                            Else
                                If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                    HCapturadas = True
                                Else
                                    Sueldos = 0 : mCONCEPTOS.Item("13").Total = Sueldos
                                End If
                            End If
                        Else
                            HCapturadas = True
                        End If
                        If HCapturadas = True Then
                            ' Doubling apostrophes keeps the worker key from breaking the
                            ' DataTable.Select filter expression. Only the first matching row is
                            ' read.
                            Dim DatosExtra As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "'")
                            Dim Compensa As Boolean = False
                            ' A missing row or a DBNull flag leaves Compensa False, so no computed
                            ' amount is produced.
                            If DatosExtra.Length > 0 Then Compensa = IIf(IsDBNull(DatosExtra(0).Item("COMP_EJECUTIVA")) = False, DatosExtra(0).Item("COMP_EJECUTIVA"), False)
                            If Compensa = True Then
                                ' Matched as a whole entry of the list. Leaving here keeps Total
                                ' at 0 and leaves Exento and Gravado unchanged.
                                If .ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & .ClaveDepartamento.Trim & ",") Then Exit Function
                                ' As with the department list, spaces are stripped from the
                                ' parameter list and an empty position key skips the check.
                                If .ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & .ClavePuesto.Trim & ",") Then Exit Function
                                Meses = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                                Meses = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                                NumMeses = mCONCEPTOS.Item("DAUS").Total
                                ' The effective day count is DVIG + DVAC + DIASC + DPEND − DAUS +
                                ' DIASO, all read from Totals that must already be set for this
                                ' worker.
                                Meses = mCONCEPTOS.Item("DVIG").Total + Meses - NumMeses
                                Meses += mCONCEPTOS.Item("DIASO").Total
                                If Meses <= 0 Then Meses = 0
                                PrimaVacaD = 0.13
                                ' Simplifies to mUMA × 1.3 × Meses. With mUMA 100 and Meses 15 the
                                ' cap is 1950, while a salary of 500 gives 500 × 0.13 × 15 = 975,
                                ' so 975 is kept.
                                Exento = (mUMA * 10) * 30 * 0.13 / 30 * Meses
                                Sueldos = (mTRABAJADOR.SueldoDiario * 0.13) * Meses
                                If Sueldos > Exento Then Sueldos = Exento
                                ' The computed amount is also stored in Cap2, overwriting any
                                ' captured value there.
                                mCONCEPTOS.Item("13").Cap2 = Sueldos
                                mCONCEPTOS.Item("13").Total = Sueldos
                            End If
                        End If
                        ' Concept 13 is always fully taxable and, unlike most concepts here, is
                        ' not added to PGR1.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = Sueldos
                    End If
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Function p_13A_COMPENSACION_EJECUTIVA_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same pattern as 10A: the captured Cap1 replaces Total, the amount is added
                    ' to PGR1, and all of it is taxable.
                    If .Item("13A").Capturado = True Then
                        .Item("13A").Total = .Item("13A").Cap1
                    End If
                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    Function p_14_COMPENSACION_RENTA_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Unlike its neighbours, this test checks for a nonzero Cap1 rather than the
                    ' Capturado flag, so a captured zero keeps the prior Total.
                    If .Item("14").Cap1 <> 0 Then
                        .Item("14").Total = .Item("14").Cap1
                    End If
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

    Function p_15_TURNOS_DOBLES_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts double shifts paid at twice the daily salary: Cap1 2 with
                ' SueldoDiario 400 gives 1600. A captured zero forces 0. Uncaptured input still
                ' uses Cap1.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is an extra amount added on top, then the sum goes to PGR1 as fully
                ' taxable.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    Function p_16_DEVOLUCION_FONACOT_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 counts days at the daily salary; if it is zero, Cap2 is taken as a direct amount.
        ' Uncaptured input keeps the existing Total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado = True Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' This concept is entirely exempt and is added to neither PGR1 nor EXEN.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    Function p_16A_COMPENSACION_GRATIFICACION_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The captured Cap1 replaces Total, then Cap2 is always added, even when not
                    ' captured, so an uncaptured concept grows by Cap2 on each call.
                    If .Item("16A").Capturado = True Then
                        .Item("16A").Total = .Item("16A").Cap1
                    End If
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    Function p_16B_COMPENSACION_TEMPORAL_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same as 16A: captured Cap1 sets Total, Cap2 is always added, and the result
                    ' goes to PGR1 as fully taxable.
                    If .Item("16B").Capturado = True Then
                        .Item("16B").Total = .Item("16B").Cap1
                    End If
                    .Item("16B").Total += .Item("16B").Cap2
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    Function p_17B_FESTIVO_SINDICAL_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same as 16A: captured Cap1 sets Total, Cap2 is always added, and the result
                    ' goes to PGR1 as fully taxable.
                    If .Item("17B").Capturado = True Then
                        .Item("17B").Total = .Item("17B").Cap1
                    End If
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Function p_17_FESTIVOTRABAJADO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Recomputed on every call regardless of Capturado: days × salary × 2 plus
                        ' the extra amount in Cap2.
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Under two days the exempt half is capped at five times the base,
                        ' otherwise at ten times. With mUMA 100, Cap1 1 and SueldoDiario 600, the
                        ' Total of 1200 gives 500 exempt and 700 taxable.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > (mUMA * 5) Then
                                .Item("17").Exento = (mUMA * 5)
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > (mUMA * 10) Then
                                .Item("17").Exento = (mUMA * 10)
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 is assigned, not accumulated, and p_10C_HORAS_EXTRAS_FIJAS_ reads
                        ' this concept's Exento.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    Function p_18_DESCANSOTRABAJADO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same rule as concept 17: doubled days plus Cap2, added to PGR1, with the
                        ' exempt half capped at five or ten times the base depending on Cap1.
                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > (mUMA * 5) Then
                                .Item("18").Exento = (mUMA * 5)
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > (mUMA * 10) Then
                                .Item("18").Exento = (mUMA * 10)
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If
                        ' EX18 is assigned, not accumulated, and p_10C_HORAS_EXTRAS_FIJAS_ reads
                        ' this concept's Exento.
                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    Function p_19_PRIMA_DOMINICAL_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Nothing is computed unless a day count was entered or the concept is
                        ' captured. A captured concept with both counts at zero is left unchanged.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            ' Cap2 takes precedence over Cap1 and skips the exclusion checks. If
                            ' PrimaDominical is 0.25, Cap2 2 and SueldoDiario 500 give 250; with a
                            ' base of 100 the exemption is capped at 200, leaving 50 taxable.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ' The base here is chosen by the Boolean Exento_UMA, not by the
                                ' AplicaUma text used by other concepts.
                                Dim ua As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > ua * .Item("19").Cap2 Then
                                    .Item("EX19").Total = ua * .Item("19").Cap2
                                    .Item("19").Exento = ua * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' The parameter lists are searched for the key with commas on
                                    ' both sides, so a match needs the list string itself to hold
                                    ' ",key,". An excluded worker is marked not captured and the
                                    ' existing Total is left as is.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function

                                    ' Workers with Sunday as either rest day are excluded the same
                                    ' way.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If

                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    Dim ua As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Same exemption rule as the Cap2 path: up to the daily base
                                    ' per day, and any excess is taxable.
                                    If .Item("19").Total > ua * .Item("19").Cap1 Then
                                        .Item("EX19").Total = ua * .Item("19").Cap1
                                        .Item("19").Exento = ua * .Item("19").Cap1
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
                End With
            End With ' rptDOCUMENTO
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

End Class
