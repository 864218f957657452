' Computes payroll concept amounts for one worker in one period and writes each result into
' entries of a concept collection looked up by string codes such as "01", "DVIG" or "PGR1". Most
' p_ methods follow one pattern: a captured concept takes its amount from Cap1 (as days times
' SueldoDiario, or as an amount), else Cap2, else Cap3, else zero, while a non-captured concept
' reads a day count from a companion item and multiplies it by SueldoDiario. Each then sets Exento
' to zero and Gravado to Total minus Exento. p_01_Sueldo and p_10_HorasExtras add into shared
' accumulators ("PGR1", "EXEN"), and p_10 groups overtime records by week before calling helper
' functions that return amount arrays. Companion day items must already hold their values before a
' non-captured concept is computed, and every error is shown in a message box and swallowed, so a
' run continues with whatever values were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds concept "01" from days worked. A captured value overrides the day count held in
        ' "DVIG". Otherwise the days come from "DVIG" and are paid at the daily wage, split
        ' between two wages when the worker had a movement inside the period.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim uP1 As CLS_PERIODO = mPERIODO
                    If .item("01").Capturado Then
                        ' Cap1 is tested as a Boolean, so any nonzero Cap1 counts as a day count.
                        ' Example: Cap1 15 and SueldoDiario 300 set DVIG to 15 and Total to 4500;
                        ' writing DVIG here changes what later readers of that item see.
                        If .item("01").Cap1 Then 'DIAS VIG.
                            .item("DVIG").Total = .item("01").Cap1
                            .item("01").Total = mTRABAJADOR.SueldoDiario * .item("01").Cap1
                        Else
                            ' Cap2 is used only when Cap1 is zero, and it is taken as an amount,
                            ' not a day count.
                            If .item("01").Cap2 Then
                                .item("01").Total = .item("01").Cap2
                            Else
                                .item("01").Total = 0
                            End If
                        End If
                    Else
                        ' Cap1 is set from DVIG so the day count stays recorded on the concept
                        ' even when it was not captured.
                        .item("01").Cap1 = .item("DVIG").Total
                        ' A movement inside the period splits the days: DiasMovimiento days are
                        ' paid at SueldoDiario and the rest of DVIG at SalarioAnterior. Example:
                        ' DVIG 15, DiasMovimiento 5, SueldoDiario 400, SalarioAnterior 300 gives
                        ' 2000 + 3000 = 5000.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, uP1.FechaInicial, uP1.FechaFinal) Then
                            Dim mMontoAlSalInicial As Double = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                            Dim mMontoAlSalFinal As Double = mTRABAJADOR.SalarioAnterior * (.item("DVIG").Total - mTRABAJADOR.DiasMovimiento)
                            .item("01").Total = mMontoAlSalInicial + mMontoAlSalFinal
                        Else
                            .item("01").Total = mTRABAJADOR.SueldoDiario * .item("DVIG").Total
                        End If
                    End If
                    ' Salary is treated as fully taxable: Exento is zero, so Gravado equals Total.
                    .item("01").Exento = 0
                    .item("01").Gravado = .item("01").Total - .item("01").Exento
                    ' PGR1 is only ever added to here, so its starting value and any repeated call
                    ' for the same worker both carry into the sum.
                    .item("PGR1").Total += .item("01").Total
                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so items written before the failure
            ' keep their new values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02" has no derived path: when it is not captured, Total keeps whatever value it
    ''' already held and only Exento and Gravado are recomputed.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.item("02")
                If .Capturado Then
                    ' Unlike concept "01", a nonzero Cap1 is copied straight into Total as an
                    ' amount and is not multiplied by the daily wage.
                    If .Cap1 Then 'DIAS VIG.
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                ' Exento is forced to zero, so Gravado always equals Total for this concept.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "02P" reads only Cap1 when captured; there is no Cap2 or Cap3 fallback, so a zero
    ''' Cap1 gives a zero Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.item("02P")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the days come from "DPXP". Example: DPXP 5 and SueldoDiario
                    ' 350 give Cap1 5 and Total 1750.
                    .Cap1 = mCONCEPTOS.item("DPXP").Total
                    .Total = mCONCEPTOS.item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "03" pays pending days. A captured Cap1 also overwrites the "DPEND" day count, while
    ''' Cap2 and Cap3 are used as amounts.
    ''' </summary>
    Public Function p_03_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("03")
                If .Capturado Then
                    If .Cap1 Then 'DIAS VIG.
                        mCONCEPTOS.item("DPEND").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Days are recalculated only when nothing was paid in the previous period and
                    ' the last movement code is "A" or "R"; in every other case the existing DPEND
                    ' value is used as it stands.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement must fall inside the previous period's date range,
                        ' inclusive at both ends, or DPEND is left unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days from the movement date to
                            ' the start of the current period. Example: a movement six days before
                            ' the period starts gives DPEND 6, so Total is 6 times SueldoDiario.
                            mCONCEPTOS.item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A zero or negative difference, meaning the movement is not before
                            ' the period start, is clamped to zero days.
                            If mCONCEPTOS.item("DPEND").Total > 0 Then
                                mCONCEPTOS.item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            Else
                                mCONCEPTOS.item("DPEND").Total = 0
                            End If
                            .Cap1 = mCONCEPTOS.item("DPEND").Total
                            .Total = mCONCEPTOS.item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            ' When the movement date lies outside the previous period, the pay
                            ' uses whatever DPEND already held from earlier processing.
                            .Cap1 = mCONCEPTOS.item("DPEND").Total
                            .Total = mCONCEPTOS.item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.item("DPEND").Total
                        .Total = mCONCEPTOS.item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_DiasPendientes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "04" is computed only when captured; otherwise Total keeps its existing value.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("04")
                If .Capturado Then
                    If .Cap1 Then 'DIAS VIG.
                        ' Cap1 is multiplied by the global rate gPARAMS02.CuartosExtras. Example:
                        ' Cap1 4 with a rate of 50 gives 200.
                        .Total = .Cap1 * gPARAMS02.CuartosExtras
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CuartosExtras : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "06" follows the shared pattern with "DAUS" as its day item: a captured Cap1
    ''' overwrites DAUS, and without capture DAUS days times SueldoDiario give Total.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("06")
                If .Capturado Then
                    If .Cap1 Then 'DIAS FALTAS.
                        mCONCEPTOS.item("DAUS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DAUS").Total
                    .Total = mCONCEPTOS.item("DAUS").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                ' The amount is stored as fully taxable; any sign or deduction handling of this
                ' amount is left to code that reads it.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_Faltas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "06A" follows the same pattern, using "DIPE" as its day item in both directions.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("06A")
                If .Capturado Then
                    If .Cap1 Then 'DIAS FALTAS.
                        mCONCEPTOS.item("DIPE").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DIPE").Total
                    .Total = mCONCEPTOS.item("DIPE").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_PermisoSinGoce : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "06B" follows the same pattern, using "DICG" as its day item.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("06B")
                If .Capturado Then
                    If .Cap1 Then 'DIAS FALTAS.
                        mCONCEPTOS.item("DICG").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DICG").Total
                    .Total = mCONCEPTOS.item("DICG").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "06C" follows the same pattern, using "DSOL" as its day item.
    ''' </summary>
    Public Function p_06C_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("06C")
                If .Capturado Then
                    If .Cap1 Then 'DIAS FALTAS.
                        mCONCEPTOS.item("DSOL").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DSOL").Total
                    .Total = mCONCEPTOS.item("DSOL").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06C_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The concept written here is "02B", not a "07" code, with "DINCAP" as its day item. Example:
    ''' DINCAP 3 and SueldoDiario 400 give Total 1200 when not captured.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("02B")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS.item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DINCAP").Total
                    .Total = mCONCEPTOS.item("DINCAP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept "02C" with "DIASM" as its day item, in the same pattern as the other
    ''' day-based concepts.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("02C")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS.item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DIASM").Total
                    .Total = mCONCEPTOS.item("DIASM").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept "02D" with "DIAST" as its day item, in the same pattern.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.item("02D")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS.item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.item("DIAST").Total
                    .Total = mCONCEPTOS.item("DIAST").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime is computed from time records: they are grouped by week, the hours in each week are
    ''' split into double and triple hours, and amounts for "10", "11", "17" and "18" are
    ''' accumulated along with their exempt parts.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the method returns at once, and every concept keeps its previous
        ' values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                ' Only the Totals of "10", "EX10" and "11" are reset; the Cap1 fields and the
                ' items "17", "18", "EX17" and "EX18" are added to below without being reset here.
                .item("10").Total = 0
                .item("EX10").Total = 0
                .item("11").Total = 0
                'Agrupa todo por semana
                Dim mCPT_TIEMPoEXTRA As New CLS_TIEMPoEXTRA_COLLECTION
                Dim mCPT_TIEMPoEXTRA_UNICO As CLS_TIEMPoEXTRA
                Dim WK As Integer
                ' Grouping relies on records of the same week being adjacent: a new accumulator
                ' starts whenever Semana differs from the previous record's week. WK starts at
                ' zero, so the first record starts a group unless its week is 0.
                For Each mCPT_TIEMPoEXTRA_1 As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    If mCPT_TIEMPoEXTRA_1.Semana <> WK Then
                        mCPT_TIEMPoEXTRA_UNICO = New CLS_TIEMPoEXTRA
                        mCPT_TIEMPoEXTRA_UNICO.ClaveConcepto = CStr(mCPT_TIEMPoEXTRA_1.Semana)
                    Else
                        ' A record in the same week as the previous one fetches that week's
                        ' accumulator from the collection by its week number as a string key.
                        mCPT_TIEMPoEXTRA_UNICO = mCPT_TIEMPoEXTRA(CStr(mCPT_TIEMPoEXTRA_1.Semana))
                    End If
                    With mCPT_TIEMPoEXTRA_UNICO
                        .DescansoActuales += mCPT_TIEMPoEXTRA_1.DescansoActuales
                        .DescansoAnteriores += mCPT_TIEMPoEXTRA_1.DescansoAnteriores
                        .DescansoTotal += mCPT_TIEMPoEXTRA_1.DescansoTotal
                        .FestivoActual += mCPT_TIEMPoEXTRA_1.FestivoActual
                        .FestivoAnteriores += mCPT_TIEMPoEXTRA_1.FestivoAnteriores
                        .FestivoTotal += mCPT_TIEMPoEXTRA_1.FestivoTotal
                        .HorasExtraActuales += mCPT_TIEMPoEXTRA_1.HorasExtraActuales
                        .HorasExtraAnteriores += mCPT_TIEMPoEXTRA_1.HorasExtraAnteriores
                        .HorasExtraTotales += mCPT_TIEMPoEXTRA_1.HorasExtraTotales
                    End With
                    mCPT_TIEMPoEXTRA_UNICO.ClavePeriodo = mCPT_TIEMPoEXTRA_1.ClavePeriodo
                    mCPT_TIEMPoEXTRA_UNICO.Semana = mCPT_TIEMPoEXTRA_1.Semana
                    mCPT_TIEMPoEXTRA.Add(mCPT_TIEMPoEXTRA_UNICO)
                    ' WK keeps the week of the record just processed for the comparison in the
                    ' next iteration.
                    WK = mCPT_TIEMPoEXTRA_1.Semana
                Next
                Dim Dobles(), Triples(), Festivo(), Descanso() As Double
                For Each mCPT_TIEMPoEXTRA_1 As CLS_TIEMPoEXTRA In mCPT_TIEMPoEXTRA
                    ' nExentos 1 is passed to the helpers as the multiplier of the weekly
                    ' exemption cap.
                    Dim Limite As Integer = 9, nExentos As Double = 1
                    ' The first 9 hours of a week are paid double and any excess triple. Example:
                    ' 12 hours give 9 double and 3 triple hours; 6 hours give 6 double and 0
                    ' triple.
                    mCPT_TIEMPoEXTRA_1.HorasExtraDobles += IIf(mCPT_TIEMPoEXTRA_1.HorasExtraActuales >= 9, 9, mCPT_TIEMPoEXTRA_1.HorasExtraActuales)
                    mCPT_TIEMPoEXTRA_1.HorasExtraTriples += IIf(mCPT_TIEMPoEXTRA_1.HorasExtraActuales >= 9, mCPT_TIEMPoEXTRA_1.HorasExtraActuales - 9, 0)
                    ' The check reads mCPT_TIEMPoEXTRA_UNICO, the group last touched by the
                    ' grouping loop, and when it is true no amounts are added for that week.
                    If Not mCPT_TIEMPoEXTRA_UNICO.IsSemanaTrunca Then ' no es proporcional
                        ' Each helper returns an array where index 0 is the total, index 1 the
                        ' exempt part and index 2 the taxable part. MontoAnterior is passed as 0.
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCPT_TIEMPoEXTRA_1.HorasExtraDobles, 0, nExentos)
                        .item("10").Cap1 += mCPT_TIEMPoEXTRA_1.HorasExtraDobles
                        .item("10").Total += Dobles(0)
                        .item("EX10").Total += Dobles(1)
                        .item("PGR1").Total += Dobles(2)
                        .item("10").Exento += Dobles(1)
                        ' Gravado is recomputed from the running Total and Exento, so after the
                        ' loop it covers all weeks.
                        .item("10").Gravado = .item("10").Total - .item("10").Exento

                        ' Triple hours carry no exemption, so "11" sets Exento to zero and only
                        ' index 0 and index 2 of the result are used.
                        Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCPT_TIEMPoEXTRA_1.HorasExtraTriples)
                        .item("11").Cap1 += mCPT_TIEMPoEXTRA_1.HorasExtraTriples
                        .item("11").Total += Triples(0)
                        .item("PGR1").Total += Triples(2)
                        .item("11").Exento = 0
                        .item("11").Gravado = .item("11").Total - .item("11").Exento

                        ' Holiday amounts are accumulated into "17" and "EX17" in the same way as
                        ' double hours, using the array returned by SUB_FESTIVO_.
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCPT_TIEMPoEXTRA_1.FestivoActual, 0, nExentos)
                        .item("17").Cap1 += mCPT_TIEMPoEXTRA_1.FestivoActual
                        .item("17").Total += Festivo(0)
                        .item("EX17").Total += Festivo(1)
                        .item("PGR1").Total += Festivo(2)
                        .item("17").Exento += Festivo(1)
                        .item("17").Gravado = .item("17").Total - .item("17").Exento

                        ' Rest-day amounts go into "18" and "EX18" through SUB_DESCANSO_, with the
                        ' same index layout.
                        Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCPT_TIEMPoEXTRA_1.DescansoActuales, 0, nExentos)
                        .item("18").Cap1 += mCPT_TIEMPoEXTRA_1.DescansoActuales
                        .item("18").Total += Descanso(0)
                        .item("EX18").Total += Descanso(1)
                        .item("PGR1").Total += Descanso(2)
                        .item("18").Exento += Descanso(1)
                        .item("18").Gravado = .item("18").Total - .item("18").Exento
                    End If
                Next
                ' The global exempt total "EXEN" receives the exempt parts of double hours,
                ' holidays and rest days; triple hours add nothing.
                .item("EXEN").Total += .item("EX10").Total
                .item("EXEN").Total += .item("EX17").Total
                .item("EXEN").Total += .item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-hour pay is SueldoDiario / 8 × 3 × Horas, all of it taxable. Example: wage 400 and 3
    ''' hours give 450 in both index 0 and index 2, with index 1 left at zero.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'Formula : Sueldo Diario / 8 * 3 * Horas
        '*Gravado al  100%
        Dim mMONTO(3) As Double
        Try
            With mTRABAJADOR
                ' mMONTO(3) declares four elements, indices 0 through 3; index 3 is never set by
                ' any helper here.
                mMONTO(0) = .SueldoDiario / 8 * 3 * Horas
                mMONTO(2) = mMONTO(0)
                'PGR1
                mMONTO(2) = mMONTO(0)
                Return mMONTO
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay is SueldoDiario / 8 × 2 × Horas. Half of that amount is exempt up to five
    ''' minimum wages times nExentos, and the rest is taxable.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim mMONTO(3) As Double
        Dim SalMin As Double, ExentoHE As Double
        Try
            With mTRABAJADOR
                ' The minimum wage comes from GetSalarioMinimo_ for this worker and period and
                ' sets both the full-exemption test and the cap.
                SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                'Gravado al 100%
                'Exento Hasta 5 Salarios minimos por semana
                ExentoHE = SalMin * 5 * nExentos
                mMONTO(0) = .SueldoDiario / 8 * 2 * Horas

                ' A worker earning the minimum wage or less has the whole amount exempt, and index
                ' 2 stays zero, so nothing is added to PGR1.
                If .SueldoDiario <= SalMin Then
                    mMONTO(1) = mMONTO(0)
                Else
                    ' Example: wage 400, 9 hours and a minimum of 200 give 900; half is 450, which
                    ' is within the 1000 cap, so 450 is exempt and 450 taxable. MontoAnterior does
                    ' not enter this comparison.
                    If (mMONTO(0) / 2) <= ExentoHE Then ' y lo pagado < exento
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                    Else ' y lo pagado > exento
                        ' Above the cap, exactly ExentoHE is exempt and the remainder of the full
                        ' amount is taxable.
                        mMONTO(1) = ExentoHE
                        mMONTO(2) = mMONTO(0) - ExentoHE
                    End If
                End If
                Return mMONTO
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is SueldoDiario × 2 × Dias. Half is exempt up to five minimum wages times
    ''' nExentos, less any exemption already used, passed in as MontoAnterior.
    ''' </summary>
    Public Overridable Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mMONTO(3) As Double
        Dim SalMin As Double, montoExento As Double
        Try
            With mTRABAJADOR
                SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                'Gravado al 100%
                'Exento Hasta 5 Salarios minimos por semana
                montoExento = SalMin * 5 * nExentos
                mMONTO(0) = .SueldoDiario * 2 * Dias

                ' At or below the minimum wage the whole amount is exempt and the taxable part
                ' stays zero.
                If .SueldoDiario <= SalMin Then
                    mMONTO(1) = mMONTO(0)
                Else
                    ' Example: wage 400 and 1 day give 800; half of that, 400, plus MontoAnterior
                    ' 0 is within a 1000 cap, so it splits 400 exempt and 400 taxable.
                    If (((mMONTO(0) / 2)) + MontoAnterior) <= montoExento Then
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                    Else
                        ' Over the cap, only the unused part of the cap is exempt. Example: wage
                        ' 1500 and 2 days give 6000, so 1000 is exempt and 5000 taxable when
                        ' MontoAnterior is 0.
                        mMONTO(1) = montoExento - MontoAnterior
                        mMONTO(2) = mMONTO(0) - montoExento + MontoAnterior
                    End If
                End If
                Return mMONTO
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function

End Class
