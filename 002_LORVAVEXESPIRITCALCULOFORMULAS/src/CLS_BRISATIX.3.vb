' Computes overtime, holiday and rest-day pay for one worker and splits each amount into exempt
' and taxable parts, posting them into the concept collection under keys such as "10", "11", "17",
' "18" and "10C". p_10_HORAS_EXTRAS_ first merges the time entries into one record per week. For
' each week it calls the private SUB_ helpers, which return arrays with the pay at index 0. It
' then takes the exempt parts out of a weekly allowance worth five times the daily UMA or minimum
' wage, which doubles, holidays, rest days and fixed hours draw on in that order. The p_10A,
' p_10B, p_10C and p_11A methods work from captured Cap1 values, and p_10C_HORAS_EXTRAS_FIJAS_
' reads the Exento of 10, 17 and 18, so it depends on p_10_HORAS_EXTRAS_ having run first on the
' same collection.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Convert
Imports MinetraLogic.MAIN_LOGIC
Imports LORVAVEX.ESPIRIT.MOD_HERRAMIENTAS
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Posts weekly overtime, holiday, rest-day and fixed-hour amounts from mCONCEPTOSHrs into
    ''' mCONCEPTOS, sharing one weekly exempt allowance across the four kinds of pay in a fixed
    ''' order. Having no As clause, it returns Object, and the value is always Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time entries nothing is reset or posted, so the concepts keep whatever values
        ' they already had.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mPERIODO : End With
            With mCONCEPTOS : End With
            With mTRABAJADOR

                ' Only 10, EX10 and 11 are zeroed here; 17, 18, 10C, PGR1, EX17, EX18 and EXEN are
                ' only added to below, so they build on their values from before the call.
                mCONCEPTOS("10").Total = 0
                mCONCEPTOS("EX10").Total = 0
                mCONCEPTOS("11").Total = 0

                ' Holds the week of the previous entry and starts at 0, so the first entry opens a
                ' new weekly record unless its Semana is 0.
                Dim vSEMANA_ANTERIOR_SEMANA As Integer
                Dim aDOBLES As Double()
                Dim aTRIPLES As Double()
                Dim aDESCANSOS As Double()
                Dim aFESTIVOS As Double()
                Dim aFIJAS As Double()
                Dim acumexentos As Double
                Dim nExentos As Integer
                Dim nAcumulados As Double
                Dim UMAGRAVADO_DESCANSO As Double
                Dim UMAExentoAcumulado As Double
                Dim ImportesExentosHrsDbls As Double

                Dim _CLS_TIEMPoEXTRA As CLS_TIEMPoEXTRA
                _CLS_TIEMPoEXTRA = Nothing

                Dim CLS_TIEMPoEXTRA01 As CLS_TIEMPoEXTRA

                Dim _CLS_TIEMPoEXTRA_COLLECTION As New CLS_TIEMPoEXTRA_COLLECTION

                ImportesExentosHrsDbls = 0

                nAcumulados = 0
                ' Ends up as the number of input entries. It is passed to the helpers as their
                ' nExentos argument, where SUB_DESCANSO_ multiplies its exempt cap by it.
                Dim i As Integer = 0

                ' Merges entries into one CLS_TIEMPoEXTRA per week, keyed by the week number as
                ' text. Only consecutive entries with the same Semana are merged, so the input is
                ' expected in week order.
                For Each _CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    i = i + 1
                    If _CLS_TIEMPoEXTRA.Semana <> vSEMANA_ANTERIOR_SEMANA Then
                        CLS_TIEMPoEXTRA01 = New CLS_TIEMPoEXTRA
                        CLS_TIEMPoEXTRA01.ClaveConcepto = _CLS_TIEMPoEXTRA.Semana.ToString
                    Else
                        ' Same week as the previous entry, so the record built for it is fetched
                        ' back by its key, and the amounts are summed into it.
                        CLS_TIEMPoEXTRA01 = _CLS_TIEMPoEXTRA_COLLECTION(_CLS_TIEMPoEXTRA.Semana.ToString)
                    End If
                    With CLS_TIEMPoEXTRA01
                        .DescansoActuales += _CLS_TIEMPoEXTRA.DescansoActuales
                        .DescansoAnteriores += _CLS_TIEMPoEXTRA.DescansoAnteriores
                        .DescansoTotal += _CLS_TIEMPoEXTRA.DescansoTotal
                        .FestivoActual += _CLS_TIEMPoEXTRA.FestivoActual
                        .FestivoAnteriores += _CLS_TIEMPoEXTRA.FestivoAnteriores
                        .FestivoTotal += _CLS_TIEMPoEXTRA.FestivoTotal
                        .HorasExtraActuales += _CLS_TIEMPoEXTRA.HorasExtraActuales
                        .HorasExtraAnteriores += _CLS_TIEMPoEXTRA.HorasExtraAnteriores
                        .HorasExtraTotales += _CLS_TIEMPoEXTRA.HorasExtraTotales
                        .HorasExtra_fijas += _CLS_TIEMPoEXTRA.HorasExtra_fijas
                        .ClavePeriodo = _CLS_TIEMPoEXTRA.ClavePeriodo
                        .Semana = _CLS_TIEMPoEXTRA.Semana
                    End With
                    ' The merged record is handed to Add on every pass, including passes where it
                    ' was fetched from the same collection.
                    _CLS_TIEMPoEXTRA_COLLECTION.Add(CLS_TIEMPoEXTRA01)
                    vSEMANA_ANTERIOR_SEMANA = _CLS_TIEMPoEXTRA.Semana
                Next _CLS_TIEMPoEXTRA

                ' Resets the marker so the second loop can detect week changes from its first
                ' record.
                vSEMANA_ANTERIOR_SEMANA = 0
                ' Concept 10's Exento_UMA flag chooses between the daily UMA and the daily minimum
                ' wage. The same choice is made inside SUB_HORAS_EXTRAS_DOBLES_P_, so the doubles'
                ' exempt half can never exceed this allowance.
                UMAGRAVADO_DESCANSO = IIf(mCONCEPTOS("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                For Each _CLS_TIEMPoEXTRA In _CLS_TIEMPoEXTRA_COLLECTION
                    ' Weekly exempt allowance, restored to five daily values for each merged
                    ' record; for example, a daily value of 80 gives 400.
                    UMAExentoAcumulado = UMAGRAVADO_DESCANSO * 5
                    ' nAcumulados sums the exempt halves returned by the helpers and is cleared
                    ' when the week changes.
                    If _CLS_TIEMPoEXTRA.Semana <> vSEMANA_ANTERIOR_SEMANA Then
                        nAcumulados = 0
                    End If
                    acumexentos = i
                    nExentos = 9
                    With _CLS_TIEMPoEXTRA
                        ' The first 9 current overtime hours go to doubles and the rest to
                        ' triples; for example, 12 hours gives 9 doubles and 3 triples, and 7
                        ' hours gives 7 doubles and 0 triples.
                        .HorasExtraDobles += IIf(_CLS_TIEMPoEXTRA.HorasExtraActuales >= nExentos, nExentos, _CLS_TIEMPoEXTRA.HorasExtraActuales)
                        .HorasExtraTriples += IIf(_CLS_TIEMPoEXTRA.HorasExtraActuales >= nExentos, _CLS_TIEMPoEXTRA.HorasExtraActuales - nExentos, 0)
                    End With

                    ' The flag is read from CLS_TIEMPoEXTRA01 as the grouping loop left it. When
                    ' it is True, nothing is posted for the record and the previous-week marker is
                    ' not advanced.
                    If CLS_TIEMPoEXTRA01.IsSemanaTrunca = False Then
                        ' Returns the pay at index 0 and the exempt half, capped at five daily
                        ' values, at index 1. Index 1 is both carried in nAcumulados and taken out
                        ' of the allowance.
                        aDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _CLS_TIEMPoEXTRA.HorasExtraDobles, 0, acumexentos, nAcumulados, mCONCEPTOS("10").Exento_UMA)
                        With mCONCEPTOS("10")
                            .Cap1 += _CLS_TIEMPoEXTRA.HorasExtraDobles
                            .Total += aDOBLES(0)
                        End With
                        nAcumulados += aDOBLES(1)

                        ImportesExentosHrsDbls = aDOBLES(1)

                        ' Because index 1 is capped at the same five daily values as the
                        ' allowance, this branch is taken when the doubles reach the cap. The
                        ' whole allowance goes to EX10 and 10.Exento, leaving nothing for the
                        ' holiday, rest-day and fixed-hour pay of this week.
                        If ImportesExentosHrsDbls >= UMAExentoAcumulado Then
                            With mCONCEPTOS("EX10") : .Total += UMAExentoAcumulado : End With
                            With mCONCEPTOS("10") : .Exento += UMAExentoAcumulado : End With

                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            UMAExentoAcumulado = 0
                        ElseIf mCONCEPTOS("10").Total > 0 Then
                            With mCONCEPTOS("EX10") : .Total += aDOBLES(1) : End With
                            With mCONCEPTOS("10") : .Exento += aDOBLES(1) : End With
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            UMAExentoAcumulado = UMAExentoAcumulado - aDOBLES(1)
                            UMAExentoAcumulado = IIf(UMAExentoAcumulado <= 0, 0, UMAExentoAcumulado)
                        End If



                        ' Triple hours come back fully taxable. Index 0 holds the pay and index 2
                        ' holds the same amount for PGR1.
                        aTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, _CLS_TIEMPoEXTRA.HorasExtraTriples)

                        With mCONCEPTOS("11") : .Cap1 += _CLS_TIEMPoEXTRA.HorasExtraTriples : .Total += aTRIPLES(0) : End With
                        With mCONCEPTOS("PGR1") : .Total += aTRIPLES(2) : End With
                        ' The 11.Exento value is forced to 0 each week, so 11.Gravado always
                        ' equals the accumulated 11.Total.
                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento

                        ' Holiday pay is doubled per day. Its exempt half draws on whatever
                        ' allowance the doubles left, through EX17 and 17.Exento.
                        aFESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _CLS_TIEMPoEXTRA.FestivoActual, 0, acumexentos, nAcumulados, mCONCEPTOS("17").Exento_UMA)
                        With mCONCEPTOS("17") : .Cap1 += _CLS_TIEMPoEXTRA.FestivoActual : .Total += aFESTIVOS(0) : End With
                        nAcumulados += aFESTIVOS(1)
                        ImportesExentosHrsDbls = aFESTIVOS(1)

                        ' The allowance > 0 test keeps an allowance used up by the doubles from
                        ' posting a zero exemption through this branch.
                        If ImportesExentosHrsDbls >= UMAExentoAcumulado And UMAExentoAcumulado > 0 Then
                            With mCONCEPTOS("EX17") : .Total += UMAExentoAcumulado : End With
                            With mCONCEPTOS("17") : .Exento += UMAExentoAcumulado : End With
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            UMAExentoAcumulado = 0
                        ElseIf ImportesExentosHrsDbls > 0 And UMAExentoAcumulado > 0 And ImportesExentosHrsDbls < UMAExentoAcumulado Then

                            With mCONCEPTOS("EX17") : .Total += aFESTIVOS(1) : End With
                            With mCONCEPTOS("17") : .Exento += aFESTIVOS(1) : End With
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            UMAExentoAcumulado = UMAExentoAcumulado - aFESTIVOS(1)
                            UMAExentoAcumulado = IIf(UMAExentoAcumulado <= 0, 0, UMAExentoAcumulado)
                        Else
                            ' Reached when the allowance is already 0 or the holiday has no exempt
                            ' half. Nothing is added to the exemption, and 17.Gravado is refreshed
                            ' so the new holiday pay counts as taxable.
                            If mCONCEPTOS("17").Total <> 0 And ImportesExentosHrsDbls > 0 Then
                                With mCONCEPTOS("EX17") : .Total += 0 : End With
                                With mCONCEPTOS("17") : .Exento += 0 : End With
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            End If
                        End If

                        ' Rest-day pay follows the same pattern under 18/EX18. The helper's cap is
                        ' multiplied by acumexentos, the count of input entries.
                        aDESCANSOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _CLS_TIEMPoEXTRA.DescansoActuales, 0, acumexentos, nAcumulados, mCONCEPTOS("18").Exento_UMA)
                        With mCONCEPTOS("18") : .Cap1 += _CLS_TIEMPoEXTRA.DescansoActuales : .Total += aDESCANSOS(0) : End With
                        nAcumulados += aDESCANSOS(1)
                        ImportesExentosHrsDbls = aDESCANSOS(1)

                        If ImportesExentosHrsDbls >= UMAExentoAcumulado And UMAExentoAcumulado > 0 Then
                            With mCONCEPTOS("EX18") : .Total += UMAExentoAcumulado : End With
                            With mCONCEPTOS("18") : .Exento += UMAExentoAcumulado : End With
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            UMAExentoAcumulado = 0
                        ElseIf ImportesExentosHrsDbls > 0 And UMAExentoAcumulado > 0 And ImportesExentosHrsDbls < UMAExentoAcumulado Then
                            With mCONCEPTOS("EX18") : .Total += aDESCANSOS(1) : End With
                            With mCONCEPTOS("18") : .Exento += aDESCANSOS(1) : End With
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            UMAExentoAcumulado = UMAExentoAcumulado - aDESCANSOS(1)
                            UMAExentoAcumulado = IIf(UMAExentoAcumulado <= 0, 0, UMAExentoAcumulado)
                        Else
                            ' With the allowance used up or nothing exempt, the rest-day amount
                            ' stays taxable, and the allowance is forced to 0, so the fixed hours
                            ' that follow get no exemption.
                            If mCONCEPTOS("18").Total <> 0 And ImportesExentosHrsDbls >= 0 Then
                                With mCONCEPTOS("EX18") : .Total += 0 : End With
                                With mCONCEPTOS("18") : .Exento += 0 : End With
                                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                                UMAExentoAcumulado = 0
                            End If
                        End If

                        ' Fixed hours are priced on a seven-hour day and take the last of the
                        ' allowance. Their exemption is booked to EX10, not to a separate EX
                        ' concept.
                        aFIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, _CLS_TIEMPoEXTRA.HorasExtra_fijas, 0, acumexentos, nAcumulados, mCONCEPTOS("10C").Exento_UMA)
                        With mCONCEPTOS("10C")
                            .Cap1 += _CLS_TIEMPoEXTRA.HorasExtra_fijas
                            .Total += aFIJAS(0)
                        End With
                        nAcumulados += aFIJAS(1)

                        ImportesExentosHrsDbls = aFIJAS(1)
                        If ImportesExentosHrsDbls >= UMAExentoAcumulado And UMAExentoAcumulado > 0 Then
                            With mCONCEPTOS("EX10") : .Total += UMAExentoAcumulado : End With
                            With mCONCEPTOS("10C") : .Exento += UMAExentoAcumulado : End With
                            mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                            UMAExentoAcumulado = 0
                        ElseIf ImportesExentosHrsDbls > 0 And UMAExentoAcumulado > 0 And ImportesExentosHrsDbls < UMAExentoAcumulado Then

                            With mCONCEPTOS("EX10") : .Total += aFIJAS(1) : End With
                            With mCONCEPTOS("10C") : .Exento += aFIJAS(1) : End With
                            mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                            UMAExentoAcumulado = UMAExentoAcumulado - aFIJAS(1)
                            UMAExentoAcumulado = IIf(UMAExentoAcumulado <= 0, 0, UMAExentoAcumulado)
                        Else
                            ' Once the allowance is at 0, the fixed-hour exempt half adds nothing
                            ' more to EX10 and 10C.Exento, so it stays within the allowance.
                            If mCONCEPTOS("10C").Total <> 0 And ImportesExentosHrsDbls >= 0 Then
                                With mCONCEPTOS("EX10") : .Total += Min(ImportesExentosHrsDbls, UMAExentoAcumulado) : End With
                                With mCONCEPTOS("10C") : .Exento += Min(ImportesExentosHrsDbls, UMAExentoAcumulado) : End With
                                mCONCEPTOS("10C").Gravado = mCONCEPTOS("10C").Total - mCONCEPTOS("10C").Exento
                                UMAExentoAcumulado = 0
                            End If
                        End If


                        ' Advanced only inside the gated block, so the week-change test on the
                        ' next record compares against the last week that was actually posted.
                        vSEMANA_ANTERIOR_SEMANA = _CLS_TIEMPoEXTRA.Semana
                    End If

                Next
                ' EXEN receives the final EX10, EX17 and EX18 totals once, after all weeks, and
                ' these add to any value it already held.
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX10").Total : End With
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX17").Total : End With
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX18").Total : End With
            End With

        Catch ex As Exception
            ' The error is shown and not rethrown, so amounts posted before the failure stay in
            ' mCONCEPTOS. A helper that fails returns Nothing, and indexing that result lands
            ' here.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns four elements. Index 0 is the pay, at three times an eighth of SueldoDiario per
    ''' hour; index 2 is a copy of it; the rest stay 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim HORAS3(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' For example, SueldoDiario 400 and 3 hours gives 400 / 8 * 3 * 3 = 450.
                    HORAS3(0) = .SueldoDiario / 8 * 3 * Horas
                    HORAS3(2) = HORAS3(0)
                    HORAS3(2) = HORAS3(0)
                End If
            End With
            Return HORAS3
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns five elements: pay at 0, exempt part at 1, taxable part at 2 and the exempt part
    ''' again at 3. The cap is five times the daily UMA or minimum wage, chosen by ExentoUMA, and
    ''' zero or negative hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim CTE_NUM_HRS_EXEN As Double, HORAS01(4) As Double
        Try
            With mTRABAJADOR : With mPERIODO
                    If Horas > 0 Then
                        Dim UMAGRAVADO As Double
                        UMAGRAVADO = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        CTE_NUM_HRS_EXEN = UMAGRAVADO * 5
                        ' Double time on an eight-hour day; for example, SueldoDiario 400 and 9
                        ' hours gives 50 * 2 * 9 = 900.
                        HORAS01(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' Half the pay is exempt up to the cap. With 900 of pay and a cap of 400,
                        ' the half of 450 exceeds the cap, so 400 is exempt and 500 is taxable;
                        ' with a cap of 500, the pay splits 450/450.
                        If HORAS01(0) / 2 <= CTE_NUM_HRS_EXEN Then
                            HORAS01(1) = HORAS01(0) / 2
                            HORAS01(2) = HORAS01(0) / 2
                            HORAS01(3) = HORAS01(0) / 2
                        Else
                            HORAS01(1) = CTE_NUM_HRS_EXEN
                            HORAS01(2) = HORAS01(0) - CTE_NUM_HRS_EXEN
                            HORAS01(3) = CTE_NUM_HRS_EXEN
                        End If
                    End If
                End With : End With
            Return HORAS01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as the doubles helper, but the hourly rate divides SueldoDiario by 7 instead of
    ''' 8.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim CTE_NUM_HRS_EXEN As Double, HORAS01(4) As Double
        Try
            With mTRABAJADOR : With mPERIODO
                    If Horas > 0 Then
                        Dim UMAGRAVADO As Double
                        UMAGRAVADO = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        CTE_NUM_HRS_EXEN = UMAGRAVADO * 5
                        ' For example, SueldoDiario 350 and 4 hours gives 350 / 7 * 2 * 4 = 400.
                        HORAS01(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                        If HORAS01(0) / 2 <= CTE_NUM_HRS_EXEN Then
                            HORAS01(1) = HORAS01(0) / 2
                            HORAS01(2) = HORAS01(0) / 2
                            HORAS01(3) = HORAS01(0) / 2
                        Else
                            HORAS01(1) = CTE_NUM_HRS_EXEN
                            HORAS01(2) = HORAS01(0) - CTE_NUM_HRS_EXEN
                            HORAS01(3) = CTE_NUM_HRS_EXEN
                        End If
                    End If
                End With : End With
            Return HORAS01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day version of the split, paying double SueldoDiario per day, with the exempt cap
    ''' scaled by the nExentos passed in.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim CTE_NUM_HRS_EXEN As Double,
            DESCANSO01(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim UMAGRAVADO As Double
                        UMAGRAVADO = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap grows with nExentos; for example, a daily value of 80 and
                        ' nExentos 3 gives 80 * 5 * 3 = 1200, and nExentos 0 makes the whole pay
                        ' taxable.
                        CTE_NUM_HRS_EXEN = UMAGRAVADO * 5 * nExentos
                        DESCANSO01(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If DESCANSO01(0) / 2 <= CTE_NUM_HRS_EXEN Then
                            DESCANSO01(1) = DESCANSO01(0) / 2
                            DESCANSO01(2) = DESCANSO01(0) / 2
                            DESCANSO01(3) = DESCANSO01(0) / 2
                        Else
                            DESCANSO01(1) = CTE_NUM_HRS_EXEN
                            DESCANSO01(2) = DESCANSO01(0) - CTE_NUM_HRS_EXEN
                            DESCANSO01(3) = CTE_NUM_HRS_EXEN
                        End If
                    End If

                End With
            End With
            Return DESCANSO01
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday version of the split, paying double SueldoDiario per day. It ignores the nExentos
    ''' passed in and replaces it with the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim CTE_NUM_HRS_EXEN As Double, FESTIVO01(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim UMAGRAVADO As Double
                        UMAGRAVADO = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Rounds Dias up to a whole number: 1.5 becomes 2 and 2 stays 2. Dias of
                        ' 1.5 with a daily value of 80 therefore gives a cap of 800.
                        nExentos = IIf(Dias - ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                        CTE_NUM_HRS_EXEN = UMAGRAVADO * 5 * nExentos
                        FESTIVO01(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If FESTIVO01(0) / 2 <= CTE_NUM_HRS_EXEN Then
                            FESTIVO01(1) = FESTIVO01(0) / 2
                            FESTIVO01(2) = FESTIVO01(0) / 2
                            FESTIVO01(3) = FESTIVO01(0) / 2
                        Else
                            FESTIVO01(1) = CTE_NUM_HRS_EXEN
                            FESTIVO01(2) = FESTIVO01(0) - CTE_NUM_HRS_EXEN
                            FESTIVO01(3) = CTE_NUM_HRS_EXEN
                        End If
                    End If
                End With
            End With
            Return FESTIVO01
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 10A is fully taxable. Exento and Gravado are cleared first, then the captured
    ''' amount, or any Total already set, is moved wholly into Gravado.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS : With mTRABAJADOR : With mPERIODO
                    Dim CTE_UMA As Double
                    CTE_UMA = IIf(mCONCEPTOS.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("10A").Exento = 0
                    mCONCEPTOS.Item("10A").Gravado = 0
                    ' When 10A is not captured, Total keeps whatever value it had on entry.
                    If mCONCEPTOS.Item("10A").Capturado = True Then
                        mCONCEPTOS.Item("10A").Total = mCONCEPTOS.Item("10A").Cap1
                    End If

                    If mCONCEPTOS.Item("10A").Total <> 0 Then

                        mCONCEPTOS.Item("10A").Exento = 0
                        mCONCEPTOS.Item("10A").Gravado = mCONCEPTOS.Item("10A").Total
                        mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10A").Exento
                    End If
                End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 10B holds a captured amount, not hours, and is split like the computed doubles, with
    ''' a cap of five daily UMA or minimum-wage values chosen by the AplicaUma text "SI".
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS : With mTRABAJADOR : With mPERIODO
                    Dim CTE_UMA As Double,
                    CTE_NUM_HRS_EXEN As Double
                    CTE_UMA = IIf(mCONCEPTOS.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    CTE_NUM_HRS_EXEN = CTE_UMA * 5 * 1
                    mCONCEPTOS.Item("10B").Exento = 0
                    mCONCEPTOS.Item("10B").Gravado = 0
                    If mCONCEPTOS.Item("10B").Capturado = True Then
                        mCONCEPTOS.Item("10B").Total = mCONCEPTOS.Item("10B").Cap1
                        ' A worker whose daily pay does not exceed the daily value chosen above
                        ' gets the whole 10B amount as exempt.
                        If mTRABAJADOR.SueldoDiario <= CTE_UMA Then
                            mCONCEPTOS.Item("10B").Exento = mCONCEPTOS.Item("10B").Total
                            mCONCEPTOS.Item("10B").Gravado = 0
                        Else
                            ' For example, a captured 1000 and a cap of 400 gives a half of 500
                            ' above the cap, so 400 is exempt and 600 is taxable. Only EX10
                            ' receives the exemption, not EXEN.
                            If mCONCEPTOS.Item("10B").Total / 2 <= CTE_NUM_HRS_EXEN Then
                                mCONCEPTOS.Item("10B").Exento = mCONCEPTOS.Item("10B").Total / 2
                                mCONCEPTOS.Item("10B").Gravado = mCONCEPTOS.Item("10B").Total / 2
                            Else
                                mCONCEPTOS.Item("10B").Exento = CTE_NUM_HRS_EXEN
                                mCONCEPTOS.Item("10B").Gravado = mCONCEPTOS.Item("10B").Total - CTE_NUM_HRS_EXEN
                            End If

                        End If


                        mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10B").Exento
                    End If
                End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes concept 10C from captured hours only when Capturado is True. It overwrites Total,
    ''' Exento and Gravado, while EX10 and EXEN are only added to.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("10C").Capturado = True Then
                            ' Cap1 counts hours priced on a seven-hour day at double rate; for
                            ' example, 4 hours at SueldoDiario 350 gives 4 * 50 * 2 = 400.
                            mCONCEPTOS.Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            mCONCEPTOS.Item("10C").Exento = 0
                            mCONCEPTOS.Item("10C").Gravado = 0
                            Dim CTE_UMA As Double,
                               CTE_NUM_HRS_EXEN As Double,
                               accum_10 As Double
                            CTE_UMA = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            CTE_NUM_HRS_EXEN = CTE_UMA * 5
                            If mCONCEPTOS.Item("10C").Total <> 0 Then
                                If mTRABAJADOR.SueldoDiario <= CTE_UMA Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                    mCONCEPTOS.Item("10C").Gravado = 0
                                Else
                                    If mCONCEPTOS.Item("10C").Total / 2 <= CTE_NUM_HRS_EXEN Then
                                        mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                    Else
                                        mCONCEPTOS.Item("10C").Exento = CTE_NUM_HRS_EXEN
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - CTE_NUM_HRS_EXEN
                                    End If

                                    ' Checked only when daily pay exceeds the UMA value. If the
                                    ' exemptions already posted on 10, 17 and 18 pass the cap, 10C
                                    ' becomes fully taxable, so this call must follow
                                    ' p_10_HORAS_EXTRAS_.
                                    accum_10 = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento
                                    If accum_10 > CTE_NUM_HRS_EXEN Then
                                        mCONCEPTOS.Item("10C").Exento = 0
                                        mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total
                                    End If

                                End If
                                ' 10C's exemption goes to both EX10 and EXEN here, while
                                ' p_10_HORAS_EXTRAS_ passes EX10 to EXEN only at its end.
                                mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 11A is fully taxable. When captured, Total and Gravado both take Cap1, and Exento is
    ''' left as it was.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS : With mTRABAJADOR : With mPERIODO
                    Dim CTE_UMA As Double,
                    CTE_NUM_HRS_EXEN As Double
                    CTE_UMA = IIf(mCONCEPTOS.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    CTE_NUM_HRS_EXEN = CTE_UMA * 5 * 1
                    If mCONCEPTOS.Item("11A").Capturado = True Then
                        mCONCEPTOS.Item("11A").Total = mCONCEPTOS.Item("11A").Cap1
                        mCONCEPTOS.Item("11A").Gravado = mCONCEPTOS.Item("11A").Cap1
                    End If
                End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

End Class
