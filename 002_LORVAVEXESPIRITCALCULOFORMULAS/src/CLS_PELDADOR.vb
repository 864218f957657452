' Computes payroll concept amounts for one worker in one period and writes them into the concept
' collection passed in, keyed by code strings. Each p_ method reads a concept's captured values
' (Capturado, Cap1 to Cap3). When nothing was captured, it instead reads day counts kept in other
' concepts' Total (such as DVIG, DAUS or DPEND) and multiplies them by the worker's daily salary,
' then sets Exento and Gravado. Some methods also add into shared concepts: p_01 and p_10 add to
' PGR1, p_10 adds to EXEN, and p_05 updates DNETO. The day-count concepts must therefore be
' filled, and the accumulators set to their starting values, before these methods run. Each method
' catches its own errors and shows them in a message box instead of rethrowing.
Imports Minetra
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

#Region "Conceptos"


    ''' <summary>
    ''' Parameterless constructor with no setup; every value these calculations use arrives through
    ''' the method arguments or the global parameter object read in p_04.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Computes concept 01 from the worker's daily salary and the day count in DVIG. A captured
    ''' Cap1 is a day count that also replaces DVIG. A captured Cap2 is a fixed amount. Without
    ''' capture, a salary movement inside the period splits the days between the new and previous
    ''' daily salary.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim cCOLc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim xTotal As Double
                Dim xAnterior As Double
                ' Cap1 takes priority over Cap2; when both are zero the concept pays nothing even
                ' though it was captured.
                If cCOLc.Item("01").Capturado Then
                    If (cCOLc.Item("01").Cap1 <> 0) Then

                        ' DVIG is overwritten with the captured days so that the later branch and
                        ' any other reader of DVIG see the same count used for the payment.
                        cCOLc.Item("DVIG").Total = cCOLc.Item("01").Cap1
                        cCOLc.Item("01").Total = .SueldoDiario * cCOLc.Item("01").Cap1
                    ElseIf (cCOLc.Item("01").Cap2 <> 0) Then

                        cCOLc.Item("01").Total = cCOLc.Item("01").Cap2
                    Else

                        cCOLc.Item("01").Total = 0
                    End If
                Else
                    ' Cap1 mirrors DVIG so the stored day count matches the days actually paid.
                    cCOLc.Item("01").Cap1 = cCOLc.Item("DVIG").Total
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO1.FechaInicial, mPERIODO1.FechaFinal) Then
                        ' Example: DVIG 15, DiasMovimiento 5, SueldoDiario 400 and SalarioAnterior
                        ' 350 give 5 × 400 = 2000 plus (15 − 5) × 350 = 3500, so the total is
                        ' 5500.
                        xTotal = (.SueldoDiario * .DiasMovimiento)
                        xAnterior = (.SalarioAnterior * (cCOLc.Item("DVIG").Total - .DiasMovimiento))
                        cCOLc.Item("01").Total = xTotal + xAnterior
                    Else
                        cCOLc.Item("01").Total = .SueldoDiario * cCOLc.Item("DVIG").Total
                    End If
                End If
                ' The whole amount is taxable. The addition into PGR1 that follows is cumulative,
                ' so running this method twice in one calculation counts the amount twice.
                cCOLc.Item("01").Exento = 0
                cCOLc.Item("01").Gravado = cCOLc.Item("01").Total - cCOLc.Item("01").Exento
                'Agregando al bruto
                cCOLc.Item("PGR1").Total += cCOLc.Item("01").Total
            End With
        Catch ex As Exception
            ' On any error only a message is shown, and values written before the failure, such as
            ' an overwritten DVIG, stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 02, the first nonzero captured value among Cap1, Cap2 and Cap3 is taken directly
    ''' as the amount. When the concept was not captured, Total keeps whatever it already held and
    ''' only Exento and Gravado are set.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02P: a captured Cap1 is taken as the amount itself. Without capture, the DPXP day
    ''' count is paid at the daily salary; for example, DPXP 5 at 400 per day gives 2000, and Cap1
    ''' records the 5 days.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 03 follows the same capture order as concept 02: Cap1, then Cap2, then Cap3 are used
    ''' as fixed amounts, and Total is left unchanged when the concept was not captured.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("03")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_Comisiones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 04: a captured Cap1 is multiplied by CuartosExtras from the global gPARAMS02
    ''' parameters, while Cap2 or Cap3 are used as plain amounts. The result is fully taxable.
    ''' </summary>
    Function p_04_FondoAhorroDic(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("04")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * gPARAMS02.CuartosExtras
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_FondoAhorroDic : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 05 pays pending days at the daily salary. The day count comes from the capture
    ''' (Cap1, which also replaces DPEND), from a count derived from the last movement date, or from
    ''' DPEND as preloaded.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("05")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DPEND").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                    'si es dos veces en el mes vamos a calcular los dias pero si no ponemos el total de dias
                    'para saber que es 2 veces por mes se checa el SDI del periodo anterior si es Cero es ingreso o reingreso
                    'y para reportar bien se checa la fecha de ult mov El_periodo_Anterior_NO_Debe_trabajar_para_reportar_1_vez_por_mes
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        'El_periodo_Anterior_NO_Debe_trabajar_para_reportar_1_vez_por_mes
                        mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' Example: a last movement 6 days before the current period start gives
                        ' DPEND 6, so Cap1 is 6 and Total is 6 × SueldoDiario.
                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    Else
                        'SI_TRABAJO_PERIODO_ANTERIOR 

                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        ' When the last movement falls outside the previous period, DPEND is used
                        ' as it was already loaded, with no day count derived here.
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' DNETO is updated only on this entry or re-entry path: its Cap2 takes the
                    ' pending days and its Total becomes Cap1 plus those days.
                    mCONCEPTOS.Item("DNETO").Cap2 = mCONCEPTOS.Item("DPEND").Total
                    mCONCEPTOS.Item("DNETO").Total = mCONCEPTOS.Item("DNETO").Cap1 + mCONCEPTOS.Item("DNETO").Cap2
                Else
                    ' Default path for workers with earnings in the previous period or another
                    ' last movement type: DPEND is used as loaded.
                    .Cap1 = mCONCEPTOS.Item("DPEND").Total
                    .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientes : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06 prices the DAUS day count at the daily salary. A captured Cap1 replaces DAUS so
    ''' other readers see the captured days, while Cap2 or Cap3 are plain amounts.
    ''' </summary>
    Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DAUS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DAUS").Total
                    .Total = mCONCEPTOS.Item("DAUS").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_Faltas : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06A follows the same rule as 06, with DIPE as its day-count concept.
    ''' </summary>
    Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06A")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DIPE").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIPE").Total
                    .Total = mCONCEPTOS.Item("DIPE").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_PermisoSinGoce : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06B follows the same rule as 06, with DICG as its day-count concept.
    ''' </summary>
    Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06B")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DICG").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DICG").Total
                    .Total = mCONCEPTOS.Item("DICG").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept 02B, not a key matching the method name, using DINCAP as its day count; a
    ''' captured Cap1 replaces DINCAP.
    ''' </summary>
    Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 02C using DIASM as its day count, following the same capture and fallback
    ''' rules as the other day-based concepts.
    ''' </summary>
    Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept 02D using DIAST as its day count, following the same capture and fallback
    ''' rules as the other day-based concepts.
    ''' </summary>
    Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns the worker's extra-time records into concepts 10 and 11 (double and triple hours), 17
    ''' (holiday) and 18 (rest day). It adds their exempt parts into EX10, EX17 and EX18, and their
    ''' taxable parts into PGR1. Only the Totals of 10, EX10 and 11 are reset here; their Cap1 and
    ''' Exento fields, and every field of 17, 18 and EX17/EX18, keep adding to what they already
    ''' held.
    ''' </summary>
    Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            myCONCEPTOS.Item("10").Total = 0
            myCONCEPTOS.Item("EX10").Total = 0 : myCONCEPTOS.Item("11").Total = 0
            Dim cvex As CLS_TIEMPoEXTRA
            Dim dblSUB() As Double
            Dim TIEMPOS_EXTRAS As New CLS_TIEMPoEXTRA_COLLECTION
            Dim cConcepto10 As CLS_CONCEPTO
            Dim cRegHExt As CLS_TIEMPoEXTRA
            Dim sSemana As Integer
            ' Builds one summary record per week by summing each record's fields into it. A new
            ' summary starts whenever Semana differs from the previous record's, so records of the
            ' same week must be adjacent to be merged.
            For Each cvex In mCONCEPTOSHrs
                If cvex.Semana <> sSemana Then
                    cRegHExt = New CLS_TIEMPoEXTRA
                    cRegHExt.ClaveConcepto = CStr(cvex.Semana)
                Else
                    cRegHExt = TIEMPOS_EXTRAS.Item(CStr(cvex.Semana))
                End If
                With cRegHExt
                    .DescansoActuales += cvex.DescansoActuales
                    .DescansoAnteriores += cvex.DescansoAnteriores
                    .DescansoTotal += cvex.DescansoTotal
                    .FestivoActual += cvex.FestivoActual
                    .FestivoAnteriores += cvex.FestivoAnteriores
                    .FestivoTotal += cvex.FestivoTotal
                    .HorasExtraActuales += cvex.HorasExtraActuales
                    .HorasExtraAnteriores += cvex.HorasExtraAnteriores
                    .HorasExtraTotales += cvex.HorasExtraTotales
                End With
                cRegHExt.ClavePeriodo = cvex.ClavePeriodo
                cRegHExt.Semana = cvex.Semana
                TIEMPOS_EXTRAS.Add(cRegHExt)
                sSemana = cvex.Semana
            Next
            Dim mult As Double
            Dim exentos As Integer

            ' The first 9 extra hours of each week are paid double and the remainder triple. For
            ' example, 12 hours give 9 double and 3 triple hours, while 7 hours give 7 double and
            ' 0 triple.
            For Each cvex In TIEMPOS_EXTRAS
                mult = 1
                exentos = 9 * mult
                cvex.HorasExtraDobles += IIf(cvex.HorasExtraActuales >= exentos, exentos, cvex.HorasExtraActuales)
                cvex.HorasExtraTriples += IIf(cvex.HorasExtraActuales >= exentos, cvex.HorasExtraActuales - exentos, 0)

                If Not cRegHExt.IsSemanaTrunca Then


                        ' Each helper returns an array: index 0 is the amount paid, index 1 its
                        ' exempt part, and index 2 its taxable part. Index 0 goes to the concept
                        ' Total, index 1 to its exempt concept and Exento, and index 2 to PGR1.
                        dblSUB = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cvex.HorasExtraDobles, 0, mult)
                        cConcepto10 = myCONCEPTOS.Item("10")
                        cConcepto10.Cap1 += cvex.HorasExtraDobles
                        cConcepto10.Total += dblSUB(0)
                        cConcepto10 = myCONCEPTOS.Item("EX10")
                        cConcepto10.Total += dblSUB(1)
                        'Agregando al bruto
                        cConcepto10 = myCONCEPTOS.Item("PGR1")
                        cConcepto10.Total += dblSUB(2)
                        cConcepto10 = myCONCEPTOS.Item("10")
                        cConcepto10.Exento += dblSUB(1)
                        myCONCEPTOS.Item("10").Gravado = myCONCEPTOS.Item("10").Total - myCONCEPTOS.Item("10").Exento

                        'horas Triples
                        dblSUB = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cvex.HorasExtraTriples)
                        ' Triple hours have no exempt part, so concept 11's Gravado equals its
                        ' Total.
                        cConcepto10 = myCONCEPTOS.Item("11")
                        cConcepto10.Cap1 += cvex.HorasExtraTriples
                        cConcepto10.Total += dblSUB(0)
                        cConcepto10 = myCONCEPTOS.Item("PGR1")
                        cConcepto10.Total += dblSUB(2)
                        myCONCEPTOS.Item("11").Exento = 0
                        myCONCEPTOS.Item("11").Gravado = myCONCEPTOS.Item("11").Total - myCONCEPTOS.Item("11").Exento


                        'Horas Festivo
                        dblSUB = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cvex.FestivoActual, 0, mult)
                        ' Holiday hours go through SUB_FESTIVO_ and are distributed into 17, EX17
                        ' and PGR1 with the same index layout as double hours.
                        cConcepto10 = myCONCEPTOS.Item("17")
                        cConcepto10.Cap1 += cvex.FestivoActual
                        cConcepto10.Total += dblSUB(0)
                        cConcepto10 = myCONCEPTOS.Item("EX17")
                        cConcepto10.Total += dblSUB(1)
                        'Agregando al bruto
                        cConcepto10 = myCONCEPTOS.Item("PGR1")
                        cConcepto10.Total += dblSUB(2)
                        cConcepto10 = myCONCEPTOS.Item("17")
                        cConcepto10.Exento += dblSUB(1)
                        myCONCEPTOS.Item("17").Gravado = myCONCEPTOS.Item("17").Total - myCONCEPTOS.Item("17").Exento

                        'Horas Descanso
                        dblSUB = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cvex.DescansoActuales, 0, mult)
                        ' Rest-day work goes through SUB_DESCANSO_ with MontoAnterior 0, so each
                        ' week's exempt limit starts fresh.
                        cConcepto10 = myCONCEPTOS.Item("18")
                        cConcepto10.Cap1 += cvex.DescansoActuales
                        cConcepto10.Total += dblSUB(0)
                        cConcepto10 = myCONCEPTOS.Item("EX18")
                        cConcepto10.Total += dblSUB(1)
                        'Agregando al bruto
                        cConcepto10 = myCONCEPTOS.Item("PGR1")
                        cConcepto10.Total += dblSUB(2)
                        cConcepto10 = myCONCEPTOS.Item("18")
                        cConcepto10.Exento += dblSUB(1)
                        myCONCEPTOS.Item("18").Gravado = myCONCEPTOS.Item("18").Total - myCONCEPTOS.Item("18").Exento

                End If


            Next
            ' EXEN is only added to here, never reset, so it keeps any exempt amounts other
            ' methods placed there earlier.
            myCONCEPTOS.Item("EXEN").Total += myCONCEPTOS.Item("EX10").Total
            myCONCEPTOS.Item("EXEN").Total += myCONCEPTOS.Item("EX17").Total
            myCONCEPTOS.Item("EXEN").Total += myCONCEPTOS.Item("EX18").Total
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple-hour pay is the daily salary divided into 8 hourly units, times 3, times the hours;
    ''' all of it is taxable in index 2 and index 1 stays 0. For example, 400 per day gives 50 per
    ''' hour, and 3 hours × 150 = 450. After an error the function returns Nothing.
    ''' </summary>
    Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim DblTemp(3) As Double
        Try
            With mTRABAJADOR
                DblTemp(0) = .SueldoDiario / 8 * 3 * Horas
                DblTemp(2) = DblTemp(0)
                DblTemp(2) = DblTemp(0)
                Return DblTemp
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay is hourly pay × 2 × hours. Workers earning at or below the minimum get it
    ''' all exempt with no taxable part. Others get half exempt, capped at SalarioMinimo × 5 ×
    ''' nExentos, and the rest is taxable. Example: daily 400 and 9 hours gives 900; half is 450,
    ''' and with a minimum of 200 the cap is 1000, so 450 is exempt and 450 taxable.
    ''' </summary>
    Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim DblTemp(3) As Double
        Try
            With mTRABAJADOR
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim LimiteHorasExtrasExentos As Double = SalarioMinimo * 5 * nExentos


                DblTemp(0) = .SueldoDiario / 8 * 2 * Horas
                If .SueldoDiario <= SalarioMinimo Then
                    DblTemp(1) = DblTemp(0)
                ElseIf DblTemp(0) / 2 <= LimiteHorasExtrasExentos Then
                    DblTemp(1) = (DblTemp(0) / 2)
                    DblTemp(2) = (DblTemp(0) / 2)
                Else
                    ' Example of the cap: pay 1200 with a minimum of 100 gives a cap of 500, which
                    ' is below half the pay (600), so 500 is exempt and 700 taxable.
                    DblTemp(1) = LimiteHorasExtrasExentos
                    DblTemp(2) = DblTemp(0) - LimiteHorasExtrasExentos
                End If

                Return DblTemp
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is the daily salary × 2 × days, split like double hours. Here MontoAnterior
    ''' counts against the cap, so an exempt amount already used lowers what remains. Example: daily
    ''' 400 for one day gives 800; half is 400, and with a cap of 500 and no prior amount, 400 is
    ''' exempt and 400 taxable.
    ''' </summary>
    Overridable Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim DblTemp(3) As Double
        Try
            With mTRABAJADOR
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim LimiteHorasExtrasExentos As Double = SalarioMinimo * 5 * nExentos


                DblTemp(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= SalarioMinimo Then
                    DblTemp(1) = DblTemp(0)
                ElseIf (DblTemp(0) / 2) + MontoAnterior <= LimiteHorasExtrasExentos Then
                    DblTemp(1) = (DblTemp(0) / 2)
                    DblTemp(2) = (DblTemp(0) / 2)
                Else
                    ' Only the part of the cap not yet used by MontoAnterior is exempt, and
                    ' everything above it becomes taxable.
                    DblTemp(1) = LimiteHorasExtrasExentos - MontoAnterior
                    DblTemp(2) = DblTemp(0) - LimiteHorasExtrasExentos + MontoAnterior
                End If
                Return DblTemp
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " + ex.Message)
        End Try
    End Function
#End Region

End Class
