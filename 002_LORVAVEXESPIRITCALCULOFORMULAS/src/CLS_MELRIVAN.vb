' Computes payroll perception concepts for one worker in one period by reading and writing entries
' of a concept collection keyed by codes such as "01", "DVIG", "PGR1" and "EXEN". Each p_ method
' fills a concept's Total from captured values (Cap1, Cap2, Cap3) or from the worker's
' SueldoDiario, splits it into Exento and Gravado, and often adds it to the running total "PGR1".
' The methods share state only through that collection, so call order matters: p_01 sets the
' "DVIG" days that p_02 reads and extends, and p_10 zeroes "EX10" before rebuilding it and posting
' it to "EXEN". The overtime helpers return arrays holding gross in slot 0, exempt in slot 1 and
' taxed in slot 2. Errors are shown in a message box and swallowed, so writes made before the
' failure stay in the collection.
Imports LORVAVEX
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Math

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


''' <summary>
''' CLASE PARA REALIZAR LOS CALCULOS DE LOS TIPOS DE EMPLEADOS
''' </summary>
Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

#Region "CALCULO DE PERCEPCIONES"


#Region "SUELDOS : 01,02,02P, DIAS POR INDEMNIZACION 23"

    ''' <summary>
    ''' Salary concept "01", fully taxed and added to "PGR1". No value is returned; results live
    ''' only in mCONCEPTOS.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mNETO01 As Double
                    ' Captured values win: Cap1 is read as a day count, which also overwrites
                    ' "DVIG"; Cap2 is read as a ready amount; with neither, the total is zero.
                    If .Item("01").Capturado Then
                        If (.Item("01").Cap1 <> 0) Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf (.Item("01").Cap2 <> 0) Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Without capture the days come from "DVIG" and the "79" total is
                        ' subtracted, e.g. SueldoDiario 300, DVIG 6 and 79 total 300 give
                        ' 300*6-300 = 1500.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total - .Item("79").Total
                    End If

                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept "02". It reads "DVIG" days left by p_01 and adds its own days back into
    ''' "DVIG", so calling it twice on one collection counts the days twice.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02")

                If .Capturado Then
                    ' Cap1 is a day count and is also added to "DVIG"; Cap2 or Cap3 is taken as an
                    ' amount, first non-zero wins.
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim vBase As Object = mCONCEPTOS.Item("DVIG").Total
                    ' The days are "DVIG" times about 0.1667, e.g. DVIG 6 gives Cap1 of about 1.0
                    ' and, with SueldoDiario 300 and no "79" total, a Total of about 300.
                    .Cap1 = vBase * 0.16666666666666674
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) - mCONCEPTOS.Item("79").Total

                    ' After this, "DVIG" holds the worked days plus the seventh-day share (6
                    ' becomes about 7), and its Cap1 mirrors that total.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1

                    mCONCEPTOS.Item("DVIG").Cap1 = mCONCEPTOS.Item("DVIG").Total
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Paternity leave concept "02P", fully taxed; unlike "01" it does not add to "PGR1".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    ' When captured, Cap1 is taken as the amount itself, not as days.
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture the days come from "DPXP" and are paid at SueldoDiario.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)

        End Try
    End Function

#End Region


    ''' <summary>
    ''' Annual bonus "03": the first non-zero of Cap1, Cap2, Cap3 becomes the Total; if all are zero
    ''' the Total keeps whatever it held before, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If (.Item("03").Cap1 <> 0) Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf (.Item("03").Cap2 <> 0) Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf (.Item("03").Cap3 <> 0) Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04": captured Cap1 is multiplied by the global gPARAMS02.CuartosExtras. Without
    ''' capture or with Cap1 zero, the existing Total is kept and still added to "PGR1".
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Pending days "05": days are stored in "DPEND" and paid at SueldoDiario, then added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' A captured "DPEND" Cap1 overrides the automatic day count below.
                If .Item("DPEND").Capturado Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff by DayOfYear counts calendar days from the movement to the
                        ' current period's start, e.g. a movement six days before the start yields
                        ' 6 days.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions "06" follow the same first-non-zero rule as "03": Cap1, then Cap2, then Cap3,
    ''' else the prior Total is kept, and the result is added to "PGR1".
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If (.Item("06").Cap1 <> 0) Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf (.Item("06").Cap2 <> 0) Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf (.Item("06").Cap3 <> 0) Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function


#Region "SUBS"

    ''' <summary>
    ''' Overtime: sums every time-extra row into one accumulator, then pays doubles "10", triples
    ''' "11", holiday "17" and rest-day "18", posting exempt parts to "EX10", "EX17", "EX18" and
    ''' finally into "EXEN".
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing collection leaves every concept untouched, including the totals reset below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            ' Totals of "10", "EX10", "11" and "BIMS" start from zero on each run; this discards
            ' any "EX10" amount p_10A added earlier.
            With mCONCEPTOS
                'Regla de Negocio : Promedio se convierte en Tiempo Extra Tiempo nuevo.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                Dim mHX As CLS_TIEMPoEXTRA
                Dim mPQTS As CLS_TIEMPoEXTRA
                Dim mDoble() As Double
                Dim mTriples() As Double
                ' mFEST is pre-sized with zeros so mFEST(1) reads 0 when the holiday helper is not
                ' called (the "17" Cap1 branch).
                Dim mFEST(3) As Double
                Dim mDESC() As Double


                ' A non-zero "10" Cap1 is paid as the amount and skips all hour calculations. The
                ' computed path adds hours into this same Cap1, so a repeated call on the same
                ' collection takes this branch.
                If .Item("10").Cap1 <> 0 Then
                    .Item("10").Total = .Item("10").Cap1
                Else
                    mPQTS = New CLS_TIEMPoEXTRA
                    ' bPrimero keeps the first row from being counted as a change of week.
                    Dim bPrimero As Boolean = True
                    For Each mHX In mCONCEPTOSHrs
                        With mPQTS
                            .DescansoActuales += mHX.DescansoActuales
                            .DescansoAnteriores += mHX.DescansoAnteriores
                            .DescansoTotal += mHX.DescansoTotal
                            .FestivoActual += mHX.FestivoActual
                            .FestivoAnteriores += mHX.FestivoAnteriores
                            .FestivoTotal += mHX.FestivoTotal
                            .HorasExtraActuales += mHX.HorasExtraActuales
                            .HorasExtraAnteriores += mHX.HorasExtraAnteriores
                            .HorasExtraTotales += mHX.HorasExtraTotales
                            ' ClavePeriodo and Semana end up holding the last row's values.
                            .ClavePeriodo = mHX.ClavePeriodo
                            ' Total temporarily counts changes of Semana between consecutive rows,
                            ' e.g. weeks 10, 10, 11 give 1.
                            .Total += IIf((Not bPrimero) AndAlso .Semana <> mHX.Semana, 1, 0)
                            .Semana = mHX.Semana
                            bPrimero = False
                        End With
                    Next mHX
                    Dim mEXE As Double = 0
                    ' The first 18 hours of actual overtime are paid as doubles and any excess as
                    ' triples.
                    Dim oExentos As Integer = 18
                    ' Any week change means the rows span two weeks, which doubles the exemption
                    ' multiplier passed to the helpers; Total is then cleared so it does not leak
                    ' as a value.
                    Dim nQuincenas As Double = IIf(mPQTS.Total > 0, 2, 1)
                    mPQTS.Total = 0

                    Dim mHRS As Double
                    Dim iAcum1, iAcum2 As Double
                    Dim iTrip0, iTrip1, iTrip2 As Double
                    ' The non-truncated path pays the current-period hours (…Actuales); the
                    ' truncated path below pays the previous-period hours (…Anteriores).
                    If Not mPQTS.IsSemanaTrunca Then
                        If mPQTS.HorasExtraActuales > oExentos Then
                            mHRS = oExentos
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, 0, nQuincenas)
                            .Item("10").Cap1 += mHRS
                            .Item("10").Total += mDoble(0)
                            .Item("EX10").Total += mDoble(1)
                            .Item("PGR1").Total += mDoble(2)
                            .Item("10").Exento += mDoble(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            ' Excess over 18 becomes triples, e.g. 22 actual hours give 18 doubles
                            ' and 4 triples, unless "11" Cap1 supplies its own hour count.
                            mHRS = mPQTS.HorasExtraActuales - oExentos
                            If .Item("11").Cap1 <> 0 Then mHRS = .Item("11").Cap1
                            mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHRS)
                            .Item("11").Cap1 = mHRS
                            .Item("11").Total += mTriples(0)
                            .Item("PGR1").Total += mTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else
                            ' At 18 hours or fewer everything is doubles; triples are paid only
                            ' when "11" Cap1 is captured.
                            mHRS = mPQTS.HorasExtraActuales
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, 0, nQuincenas)
                            .Item("10").Cap1 += mHRS
                            .Item("10").Total += mDoble(0)
                            .Item("EX10").Total += mDoble(1)
                            .Item("PGR1").Total += mDoble(2)
                            .Item("10").Exento += mDoble(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            If .Item("11").Cap1 <> 0 Then
                                mHRS = .Item("11").Cap1
                                mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHRS)
                                .Item("11").Cap1 = mHRS
                                .Item("11").Total += mTriples(0)
                                .Item("PGR1").Total += mTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        ' Holiday "17": Cap1 is an amount with no exemption; Cap2 is an amount
                        ' whose exempt part is still computed from the actual holiday days;
                        ' otherwise the days are paid by SUB_FESTIVO_.
                        If .Item("17").Cap1 <> 0 Then
                            .Item("17").Total = .Item("17").Cap1
                        ElseIf .Item("17").Cap2 <> 0 Then
                            mHRS = mPQTS.FestivoActual
                            mFEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHRS, mDoble(1), nQuincenas)
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += mFEST(1)
                            .Item("PGR1").Total += mFEST(2)
                            .Item("17").Exento += mFEST(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            mHRS = mPQTS.FestivoActual
                            mFEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHRS, mDoble(1), nQuincenas)
                            .Item("17").Cap1 += mHRS
                            .Item("17").Total += mFEST(0)
                            .Item("EX17").Total += mFEST(1)
                            .Item("PGR1").Total += mFEST(2)
                            .Item("17").Exento += mFEST(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        ' Rest days are always computed here; the combined doubles and holiday
                        ' exempt amount is passed along as MontoAnterior.
                        mHRS = mPQTS.DescansoActuales
                        mDESC = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHRS, mDoble(1) + mFEST(1), nQuincenas)
                        .Item("18").Cap1 += mHRS
                        .Item("18").Total += mDESC(0)
                        .Item("EX18").Total += mDESC(1)
                        .Item("PGR1").Total += mDESC(2)
                        .Item("18").Exento += mDESC(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' In the truncated path each helper runs twice, the first results held in
                        ' mEXE, iAcum1 and iAcum2 and the second posted. Triple amounts stay in
                        ' iTrip0..2, and Exento/Gravado of "10", "17" and "18" are not recomputed
                        ' here.
                        If mPQTS.HorasExtraAnteriores > oExentos Then
                            mHRS = oExentos
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, 0, nQuincenas)
                            mEXE = mDoble(0)
                            iAcum1 = mDoble(1)
                            iAcum2 = mDoble(2)
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, iAcum1, nQuincenas)
                            .Item("10").Cap1 += mHRS
                            .Item("10").Total += mDoble(0)
                            .Item("EX10").Total += mDoble(1)
                            .Item("PGR1").Total += mDoble(2)
                            mHRS = mPQTS.HorasExtraAnteriores - oExentos
                            mTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHRS)
                            iTrip0 = mTriples(0)
                            iTrip1 = mTriples(1)
                            iTrip2 = mTriples(2)
                        Else
                            mHRS = mPQTS.HorasExtraAnteriores
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, 0, nQuincenas)
                            mEXE = mDoble(0)
                            iAcum1 = mDoble(1)
                            iAcum2 = mDoble(2)
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHRS, iAcum1, nQuincenas)
                            .Item("10").Cap1 += mHRS
                            .Item("10").Total += mDoble(0)
                            .Item("EX10").Total += mDoble(1)
                            .Item("PGR1").Total += mDoble(2)

                        End If
                        ' Here a captured "17" Cap2 sets the amount directly and no holiday
                        ' exemption is added to "EX17".
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            mHRS = mPQTS.FestivoAnteriores
                            mFEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHRS, mDoble(1), nQuincenas)
                            mEXE = mFEST(0)
                            iAcum1 = mFEST(1)
                            iAcum2 = mFEST(2)
                            mFEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHRS, mEXE, nQuincenas)
                            .Item("17").Cap1 += mHRS
                            .Item("17").Total += mFEST(0)
                            .Item("EX17").Total += mFEST(1)
                            .Item("PGR1").Total += mFEST(2)
                        End If
                        mHRS = mPQTS.DescansoAnteriores
                        ' Rest days from the previous period follow the same two-call pattern;
                        ' only the second result is posted.
                        mDESC = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHRS, mDoble(1) + mFEST(1), nQuincenas)
                        mEXE = mDESC(0)
                        iAcum1 = mDESC(1)
                        iAcum2 = mDESC(2)
                        mDESC = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHRS, mEXE, nQuincenas)
                        .Item("18").Cap1 += mHRS
                        .Item("18").Total += mDESC(0)
                        .Item("EX18").Total += mDESC(1)
                        .Item("PGR1").Total += mDESC(2)
                    End If
                End If
                ' "EXEN" receives the exempt totals of doubles, holiday and rest day; triples add
                ' nothing exempt.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triples pay SueldoDiario/8*3 per hour, e.g. 400 and 4 hours give 600, placed in gross and
    ''' taxed slots with nothing exempt. Zero or negative hours return all zeros; an exception
    ''' returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mRES(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mRES(0) = .SueldoDiario / 8 * 3 * Horas
                    mRES(2) = mRES(0)
                    mRES(2) = mRES(0)
                End If
            End With
            Return mRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Doubles pay SueldoDiario/8*2 per hour. A salary at or below GetSalarioMinimo_ makes all of
    ''' it exempt with nothing taxed; otherwise half is exempt, capped at minimum*5*nExentos, e.g.
    ''' 400 a day, 10 hours, minimum 200, nExentos 2 give gross 1000, exempt 500, taxed 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim mRES(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim mVtxDia As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) : Dim mEXE As Double = mVtxDia * 5 * nExentos
                        mRES(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= mVtxDia Then
                            mRES(1) = mRES(0) 'Exentos
                        Else
                            If mRES(0) / 2 <= mEXE Then
                                mRES(1) = mRES(0) / 2   'Exentos
                                mRES(2) = mRES(0) / 2   'Gravados
                            Else
                                mRES(1) = mEXE   'Exentos
                                mRES(2) = mRES(0) - mEXE   'Gravados
                            End If
                        End If
                    End If
                End With
            End With
            Return mRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rest days pay SueldoDiario*2 per day, with the same exemption rule as doubles: all exempt at
    ''' or below the minimum, else half capped at minimum*5*nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mRES(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim mVtxDia As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) : Dim mEXE As Double = mVtxDia * 5 * nExentos
                        mRES(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mVtxDia Then
                            mRES(1) = mRES(0) 'Exentos
                        Else
                            If mRES(0) / 2 <= mEXE Then
                                mRES(1) = mRES(0) / 2   'Exentos
                                mRES(2) = mRES(0) / 2   'Gravados
                            Else
                                mRES(1) = mEXE   'Exentos
                                mRES(2) = mRES(0) - mEXE   'Gravados
                            End If
                        End If
                    End If
                End With
            End With
            Return mRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Holidays pay SueldoDiario*2 per day with the same split, but the nExentos argument is
    ''' replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mRES(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        ' Rounding up: 2.5 days give 3, exactly 2 give 2, so the cap is
                        ' minimum*5*3 or minimum*5*2.
                        Dim mVtxDia As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) : nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim mEXE As Double = mVtxDia * 5 * nExentos
                        mRES(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mVtxDia Then
                            mRES(1) = mRES(0) 'Exentos
                        Else
                            If mRES(0) / 2 <= mEXE Then
                                mRES(1) = mRES(0) / 2   'Exentos
                                mRES(2) = mRES(0) / 2   'Gravados
                            Else
                                mRES(1) = mEXE   'Exentos
                                mRES(2) = mRES(0) - mEXE   'Gravados
                            End If
                        End If
                    End If
                End With
            End With
            Return mRES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
#End Region


#Region "HORAS EXTRAS FIJOS... SUBPÁGINAS"

    ''' <summary>
    ''' Fixed overtime "10A": captured Cap1 hours are paid at double the hourly SueldoDiario/8,
    ''' copied into Cap2, then split into exempt and taxed; the exempt part is also added to "EX10".
    ''' </summary>
    Public Overridable Function p_10A_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mVtxDia As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim mExe, mHED, mHRS As Double
                ' Total is cleared first, so without capture or with Cap1 zero the concept pays
                ' nothing and nothing is exempt.
                .Item("10A").Total = 0
                If .Item("10A").Capturado Then
                    If .Item("10A").Cap1 <> 0 Then
                        mHRS = mTRABAJADOR.SueldoDiario / 8
                        mHED = .Item("10A").Cap1
                        .Item("10A").Cap2 = mHED
                        .Item("10A").Total = mHED * mHRS * 2
                    End If
                End If
                mExe = 0
                If mTRABAJADOR.SueldoDiario <= mVtxDia Then
                    ' At or below the minimum wage the exemption is capped at nine double-rate
                    ' hours, e.g. SueldoDiario 160 gives a cap of 9*20*2 = 360, so 12 hours (480)
                    ' leave 360 exempt and 120 taxed.
                    Dim mTope As Double = (9 * (mTRABAJADOR.SueldoDiario / 8) * 2)
                    If .Item("10A").Total <= mTope Then
                        mExe = .Item("10A").Total
                    Else
                        mExe = mTope
                    End If
                Else
                    ' Above the minimum, half the total is exempt, capped at minimum*5.
                    Dim mTope As Double = mVtxDia * 5
                    mExe = .Item("10A").Total / 2
                    If .Item("10A").Total / 2 >= mTope Then
                        mExe = mTope
                    End If
                End If
                ' p_10 clears "EX10" at its start, so this amount survives only if p_10A runs
                ' after p_10.
                .Item("EX10").Total += mExe
                .Item("10A").Exento = mExe
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region


End Class
