' Computes one worker's payroll for one period by writing amounts into a shared collection of
' concepts keyed by short codes such as "01", "DVIG", "PGR1" and "51". Each concept carries Total,
' Exento, Gravado and the captured values Cap1 to Cap3. The five I_FORMULARIO entry points at the
' end run fixed sequences of the per-concept methods, and each step reads totals that earlier
' steps left in the collection: day counts come before earnings, earnings before the exempt and
' taxable sums, those before tax and deductions, and net-pay routing and provisions come last.
' Most concept methods share one shape: a concept flagged Capturado takes the first non-zero of
' Cap1, Cap2 and Cap3, and otherwise a formula built from other concepts, worker fields, the
' accumulations in mANUALES or gPARAMS02 settings fills it in. Every method except
' fnUltimoAniversario catches its own exceptions and shows them in a message box, so a failing
' step leaves partial values behind and the sequence carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSOFT.LOGIC
Imports LORVAVEX.ESPIRIT.CONSOFT.DATOS

''' <summary>
''' The class declares no fields of its own. All state passed between steps lives in the worker,
''' period and concept objects handed to each method, apart from outside names such as gPARAMS02,
''' dbPORCIMSS, gdtAUSENTISMOSc and MANUALES that the formulas read.
''' </summary>
Public Class CLS_DALVOBEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


#Region "01 ********************************************************** SUELDO"

    ''' <summary>
    ''' Works out concept "01" from the day count or a captured amount, and keeps the "DVIG" day
    ''' concept consistent with it. Later formulas divide by DVIG to get a daily rate, so this link
    ''' matters. The method returns Nothing; its results are left in mCONCEPTOS.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Despite its name, this variable holds concept "01". The real "DVIG" day concept is
        ' always reached through mCONCEPTOS("DVIG").
        Dim DVIG As CLS_CONCEPTO
        Try
            DVIG = mCONCEPTOS.Item("01")
            If DVIG.Capturado = True Then
                ' A captured Cap1 is read as days. It becomes the DVIG total, and the pay is days
                ' times SueldoDiario. For example, Cap1 15 with SueldoDiario 300 gives DVIG 15 and
                ' "01" 4500.
                If DVIG.Cap1 <> 0 Then
                    mCONCEPTOS("DVIG").Total = DVIG.Cap1
                    mCONCEPTOS("01").Total = mCONCEPTOS("DVIG").Total * mTRABAJADOR.SueldoDiario
                ElseIf DVIG.Cap2 <> 0 Then
                    'OBTENER LOS DiasVigente
                    mCONCEPTOS("DVIG").Total = DVIG.Cap2 / mTRABAJADOR.SueldoDiario
                    DVIG.Total = DVIG.Cap2
                ElseIf DVIG.Cap3 <> 0 Then
                    ' A captured Cap3 is taken as the amount with no change to DVIG. The days stay
                    ' as c_DVIG_DIAS_TRABAJADOR_ left them, so a daily rate derived later may not
                    ' match this amount.
                    DVIG.Total = DVIG.Cap3
                Else
                    DVIG.Total = 0
                End If

            Else
                ' When not captured, Cap1 is filled with the day count for display and the pay is
                ' days times SueldoDiario. This relies on c_DVIG_DIAS_TRABAJADOR_,
                ' c_DAUS_DIAS_AUSENTISMO_ and c_DINCAP_DIAS_INCAPACIDAD_ having already set and
                ' reduced DVIG.
                DVIG.Cap1 = mCONCEPTOS.Item("DVIG").Total
                DVIG.Total = mCONCEPTOS.Item("DVIG").Total * mTRABAJADOR.SueldoDiario
            End If

            ' Salary is posted as fully taxable. c_PGR1_PERCEPCION_GRAVADA_ later sums Gravado by
            ' Reglamento, so this is how "01" reaches the taxable base.
            DVIG.Exento = 0
            DVIG.Gravado = DVIG.Total - DVIG.Exento

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Pays concept "02P" from the paternity-leave days counted into "DPXP". Those days must
    ''' already be set by c_DPXP_DiasPermisoPaternidad, which ProcesarCalculoNomina calls first.
    ''' </summary>
    Public Overloads Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim DPXP As CLS_CONCEPTO

        Try
            DPXP = mCONCEPTOS.Item("02P")

            ' When captured, only Cap1 counts, and it is read as an amount, not days. Cap2 and
            ' Cap3 are ignored here, and a zero Cap1 sets the Total to 0.
            If DPXP.Capturado = True Then
                If DPXP.Cap1 <> 0 Then
                    DPXP.Total = DPXP.Cap1
                Else
                    DPXP.Total = 0
                End If
            Else
                ' When not captured, Cap1 records the day count and the Total is days times
                ' SueldoDiario. For example, 3 DPXP days at 300 gives 900.
                DPXP.Cap1 = mCONCEPTOS.Item("DPXP").Total
                DPXP.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            ' Exento is zeroed and Gravado is recomputed next, so the whole amount is taxable.
            DPXP.Exento = 0


            DPXP.Gravado = DPXP.Total - DPXP.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#Region "10 ********************************************************** HORAS EXTRAS"

    ''' <summary>
    ''' Pays overtime, holiday and rest-day work from the rows of mCONCEPTOSHrs. The rows are first
    ''' summed into one record, then the hours are split between doubles on "10" and triples on
    ''' "11", and then holiday days are posted to "17" and rest days to "18". Each helper returns an
    ''' array whose slot 0 is the amount, slot 1 the exempt part and slot 2 the taxable part. These
    ''' feed the EX rows, Exento/Gravado, PGR1 and EXEN.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim d1, d2, d3 As Double
        Dim h1(), AUX1(), AUX2(), AUX() As Double
        Dim d11, d12, d13 As Double
        Dim t As Double
        ' A Nothing collection exits before any concept is reset. In that case "10", "EX10" and
        ' "11" keep whatever totals they held before this call.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mCONCEPTOSsueldo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only the totals of 10, EX10 and 11 are cleared here. 17, 18, EX17, EX18, PGR1 and
            ' EXEN are added to with +=, so they rely on starting the run at zero. Cap1 of 10, 17
            ' and 18 also grows with +=.
            mCONCEPTOSsueldo.Item("10").Total = 0
            mCONCEPTOSsueldo.Item("EX10").Total = 0
            mCONCEPTOSsueldo.Item("11").Total = 0

            ' This is a fresh record used only as an accumulator. The hour and day fields are
            ' summed across all rows, and its Total field is borrowed below as a counter of week
            ' changes.
            Dim mHrs As New CLS_TIEMPoEXTRA
            For Each Concepto As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                With Concepto
                    ' Current-period and earlier-period fields are summed separately, because the
                    ' week-type branch below picks one set: the Actuales fields for a normal week
                    ' and the Anteriores fields for a truncated one.
                    mHrs.DescansoActuales += .DescansoActuales
                    mHrs.DescansoAnteriores += .DescansoAnteriores
                    mHrs.DescansoTotal += .DescansoTotal

                    mHrs.FestivoActual += .FestivoActual
                    mHrs.FestivoAnteriores += .FestivoAnteriores
                    mHrs.FestivoTotal += .FestivoTotal

                    mHrs.HorasExtraActuales += .HorasExtraActuales
                    mHrs.HorasExtraAnteriores += .HorasExtraAnteriores
                    mHrs.HorasExtraTotales += .HorasExtraTotales
                    ' After the loop, this holds the last row's period key, since each row
                    ' overwrites it.
                    mHrs.ClavePeriodo = .ClavePeriodo
                    ' Counts rows whose Semana differs from the one kept from the previous row.
                    ' The first row is compared with the accumulator's starting Semana. The count
                    ' is only tested for being above zero.
                    mHrs.Total += IIf(mHrs.Semana <> .Semana, 1, 0)
                    mHrs.Semana = .Semana
                End With
            Next
            d1 = 0
            Dim tp As Integer = 200
            ' This becomes 2 when any week change was counted and 1 otherwise. It is passed to the
            ' helpers as nExentos, which multiplies their exempt cap, so two weeks double the cap.
            Dim semanasComparar As Double = IIf(mHrs.Total > 0, 2, 1)
            ' The counter is cleared so the borrowed Total field does not carry a stray count into
            ' anything that reads mHrs afterwards.
            mHrs.Total = 0
            ' A normal week uses the Actuales fields and also fills Exento and Gravado of 10, 17
            ' and 18. The truncated-week branch uses the Anteriores fields and posts only the
            ' totals and the EX rows, plus Exento and Gravado of 11.
            If Not mHrs.IsSemanaTrunca Then
                ' tp is the hour threshold between doubles and triples. For example, 250 current
                ' hours post 200 at double rate to "10" and the remaining 50 at triple rate to
                ' "11", unless a captured "11".Cap1 replaces the 50.
                If mHrs.HorasExtraActuales > tp Then
                    t = tp
                    ' MontoAnterior is 0 on this call. h1 keeps the doubles result because festivo
                    ' and descanso below take its exempt part, h1(1), as their MontoAnterior
                    ' argument.
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, 0, semanasComparar)
                    With mCONCEPTOSsueldo.Item("10")
                        ' Cap1 and Total grow with +=, so hours and amounts add to whatever "10"
                        ' already held when this method started.
                        .Cap1 += t
                        .Total += h1(0)
                    End With
                    ' The exempt part of the doubles goes both to "EX10" and to "10".Exento, and
                    ' the taxable part goes to PGR1.
                    mCONCEPTOSsueldo.Item("EX10").Total += h1(1)
                    mCONCEPTOSsueldo.Item("PGR1").Total += h1(2)
                    mCONCEPTOSsueldo.Item("10").Exento += h1(1)
                    ' Gravado is derived only after Exento has been accumulated, so it equals
                    ' Total minus all exempt parts posted to "10" so far.
                    mCONCEPTOSsueldo.Item("10").Gravado = mCONCEPTOSsueldo.Item("10").Total - mCONCEPTOSsueldo.Item("10").Exento

                    ' These are the triple-rate hours above the threshold. A non-zero "11".Cap1
                    ' entered by the user replaces this computed count.
                    t = mHrs.HorasExtraActuales - tp
                    If mCONCEPTOSsueldo.Item("11").Cap1 <> 0 Then t = mCONCEPTOSsueldo.Item("11").Cap1
                    ' The triples helper ignores the period. Its slot 1 is never set, so every
                    ' triple-rate amount is taxable and only slot 2 reaches PGR1.
                    AUX2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, t)
                    With mCONCEPTOSsueldo.Item("11")
                        ' Cap1 of "11" is assigned, not added, so it ends as the hours used in
                        ' this call while Total is still added to.
                        .Cap1 = t
                        .Total += AUX2(0)
                    End With
                    mCONCEPTOSsueldo.Item("PGR1").Total += AUX2(2)
                    mCONCEPTOSsueldo.Item("11").Exento = 0
                    mCONCEPTOSsueldo.Item("11").Gravado = mCONCEPTOSsueldo.Item("11").Total - mCONCEPTOSsueldo.Item("11").Exento
                Else
                    ' With hours at or under the threshold, every hour goes to doubles. For
                    ' example, 40 hours all post to "10".
                    t = mHrs.HorasExtraActuales
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, 0, semanasComparar)
                    With mCONCEPTOSsueldo.Item("10")
                        .Cap1 += t
                        .Total += h1(0)
                    End With
                    mCONCEPTOSsueldo.Item("EX10").Total += h1(1)
                    mCONCEPTOSsueldo.Item("PGR1").Total += h1(2)
                    mCONCEPTOSsueldo.Item("10").Exento += h1(1)
                    mCONCEPTOSsueldo.Item("10").Gravado = mCONCEPTOSsueldo.Item("10").Total - mCONCEPTOSsueldo.Item("10").Exento

                    ' Triples are paid here only when the user captured hours in "11".Cap1.
                    ' Without that, "11" keeps the zero total set at the start.
                    If mCONCEPTOSsueldo.Item("11").Cap1 <> 0 Then
                        t = mCONCEPTOSsueldo.Item("11").Cap1
                        AUX2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, t)
                        With mCONCEPTOSsueldo.Item("11")
                            .Cap1 = t
                            .Total += AUX2(0)
                        End With
                        mCONCEPTOSsueldo.Item("PGR1").Total += AUX2(2)
                        mCONCEPTOSsueldo.Item("11").Exento = 0
                        mCONCEPTOSsueldo.Item("11").Gravado = mCONCEPTOSsueldo.Item("11").Total - mCONCEPTOSsueldo.Item("11").Exento
                    End If
                End If
                ' Holiday days from the current-period fields go to "17". The helper caps the
                ' exempt part by the day count rounded up.
                t = mHrs.FestivoActual
                ' h1(1) is the exempt part of the doubles just posted and is passed as
                ' MontoAnterior.
                AUX = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, h1(1), semanasComparar)
                With mCONCEPTOSsueldo.Item("17")
                    .Cap1 += t
                    .Total += AUX(0)
                End With
                mCONCEPTOSsueldo.Item("EX17").Total += AUX(1)
                mCONCEPTOSsueldo.Item("PGR1").Total += AUX(2)
                ' As with "10", Exento of "17" accumulates the exempt part and Gravado is taken as
                ' Total minus Exento afterwards.
                mCONCEPTOSsueldo.Item("17").Exento += AUX(1)
                mCONCEPTOSsueldo.Item("17").Gravado = mCONCEPTOSsueldo.Item("17").Total - mCONCEPTOSsueldo.Item("17").Exento

                t = mHrs.DescansoActuales
                ' The rest-day helper receives the combined exempt parts of doubles and holidays
                ' as MontoAnterior, and semanasComparar as nExentos for its cap.
                AUX1 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, t, h1(1) + AUX(1), semanasComparar)
                With mCONCEPTOSsueldo.Item("18")
                    .Cap1 += t
                    .Total += AUX1(0)
                End With
                mCONCEPTOSsueldo.Item("EX18").Total += AUX1(1)
                mCONCEPTOSsueldo.Item("PGR1").Total += AUX1(2)
                mCONCEPTOSsueldo.Item("18").Exento += AUX1(1)
                mCONCEPTOSsueldo.Item("18").Gravado = mCONCEPTOSsueldo.Item("18").Total - mCONCEPTOSsueldo.Item("18").Exento
            Else
                ' In a truncated week the earlier-period hours are used, with the same 200-hour
                ' split between doubles and triples.
                If mHrs.HorasExtraAnteriores > tp Then
                    t = tp
                    ' The doubles helper is called twice. The first result is kept in d1, d2 and
                    ' d3, the second call gets d2 as MontoAnterior, and only the second result is
                    ' posted.
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, 0, semanasComparar)
                    d1 = h1(0)
                    d2 = h1(1)
                    d3 = h1(2)
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, d2, semanasComparar)
                    With mCONCEPTOSsueldo.Item("10")
                        .Cap1 += t
                        .Total += h1(0)
                    End With
                    mCONCEPTOSsueldo.Item("EX10").Total += h1(1)
                    mCONCEPTOSsueldo.Item("PGR1").Total += h1(2)

                    ' Unlike the normal-week branch, a captured "11".Cap1 does not replace the
                    ' triple-rate hours here.
                    t = mHrs.HorasExtraAnteriores - tp
                    AUX2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, t)
                    d11 = AUX2(0)
                    d12 = AUX2(1)
                    d13 = AUX2(2)
                    With mCONCEPTOSsueldo.Item("11")
                        .Cap1 = t
                        .Total += AUX2(0)
                    End With
                    mCONCEPTOSsueldo.Item("11").Exento = 0
                    mCONCEPTOSsueldo.Item("11").Gravado = mCONCEPTOSsueldo.Item("11").Total - mCONCEPTOSsueldo.Item("11").Exento
                Else
                    ' At or under the threshold, all earlier-period hours go to doubles through
                    ' the same two-call pattern.
                    t = mHrs.HorasExtraAnteriores
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, 0, semanasComparar)
                    d1 = h1(0)
                    d2 = h1(1)
                    d3 = h1(2)
                    h1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, d2, semanasComparar)
                    With mCONCEPTOSsueldo.Item("10")
                        .Cap1 += t
                        .Total += h1(0)
                    End With
                    mCONCEPTOSsueldo.Item("EX10").Total += h1(1)
                    mCONCEPTOSsueldo.Item("PGR1").Total += h1(2)
                End If
                ' Holidays from the earlier-period fields. The first call's amount, d1, is passed
                ' as MontoAnterior to the second call, and only the second result is posted to
                ' "17" and "EX17".
                t = mHrs.FestivoAnteriores
                AUX = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, h1(1), semanasComparar)
                d1 = AUX(0)
                d2 = AUX(1)
                d3 = AUX(2)
                AUX = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, t, d1, semanasComparar)
                With mCONCEPTOSsueldo.Item("17")
                    .Cap1 += t
                    .Total += AUX(0)
                End With
                mCONCEPTOSsueldo.Item("EX17").Total += AUX(1)
                mCONCEPTOSsueldo.Item("PGR1").Total += AUX(2)


                t = mHrs.DescansoAnteriores
                ' Rest days follow the same two-call pattern. The first call takes the combined
                ' exempt parts of doubles and holidays, and the second takes the first call's
                ' amount d1.
                AUX1 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, t, h1(1) + AUX(1), semanasComparar)
                d1 = AUX1(0)
                d2 = AUX1(1)
                d3 = AUX1(2)
                AUX1 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, t, d1, semanasComparar)


                With mCONCEPTOSsueldo.Item("18")
                    .Cap1 += t
                    .Total += AUX1(0)
                End With
                mCONCEPTOSsueldo.Item("EX18").Total += AUX1(1)
                mCONCEPTOSsueldo.Item("PGR1").Total += AUX1(2)
            End If
            ' EXEN is added to here, but c_EXEN_EXENTOS_NOMINA_ later overwrites EXEN with a fresh
            ' sum of Exento values, so in ProcesarCalculoNomina these additions do not survive.
            mCONCEPTOSsueldo.Item("EXEN").Total += mCONCEPTOSsueldo.Item("EX10").Total
            mCONCEPTOSsueldo.Item("EXEN").Total += mCONCEPTOSsueldo.Item("EX17").Total
            mCONCEPTOSsueldo.Item("EXEN").Total += mCONCEPTOSsueldo.Item("EX18").Total
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple-rate hours as SueldoDiario / 8 * 3 per hour. For example, SueldoDiario 400 and
    ''' 10 hours give 50 * 3 * 10 = 1500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mconceptos As CLS_COLLECTION_CONCEPTOS, ByVal Horas As Double) As Double()
        Dim mTRABAJADORsueldo As CLS_TRABAJADORc = mTRABAJADOR
        Dim SDI As Double
        Dim AUX01(3) As Double
        Try
            ' SDI is computed before the hours check, so any failure reading these concepts ends
            ' in the catch even when Horas is zero.
            SDI = (mconceptos.Item("01").Total + mconceptos.Item("40").Total + mconceptos.Item("41").Total) / mconceptos.Item("DVIG").Total
            If Horas > 0 Then
                ' Slot 0 is the amount and slot 2 is the same value, leaving slot 1, the exempt
                ' part, at zero. With zero or negative hours all slots stay zero.
                AUX01(0) = ((mTRABAJADORsueldo.SueldoDiario) / 8) * 3 * Horas
                AUX01(2) = AUX01(0) 'suma todas las de este dia
                AUX01(2) = AUX01(0) 'suma todas las de este dia
            End If
            ' The array is declared with upper bound 3, so it has four slots, of which only 0 to 2
            ' are used. If the Try fails, the catch shows a message and the function returns
            ' Nothing, and the caller's next index into it throws into the caller's own catch.
            Return AUX01
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prices double-rate hours from an integrated daily rate and splits the result into exempt and
    ''' taxable parts. Slot 1 is the exempt part and slot 2 the taxable part, with a cap of SMG * 5
    ''' * nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim SDI As Double
        Dim SMG As Double
        Dim TopeCalculo As Double
        Dim AUX(3) As Double
        Try
            With mTRABAJADOR
                ' The daily rate is ("01" + "40" + "41") / DVIG. For example, (4500 + 300 + 300) /
                ' 15 gives 340.
                SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                'dias sin notificar
                If Horas > 0 Then
                    ' The GetSalarioMinimo_ value is fetched only when there are hours. Zero hours
                    ' return an all-zero array.
                    SMG = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    TopeCalculo = SMG * 5 * nExentos
                    ' Hourly rate times two times hours. For example, SDI 400 and 9 hours give 50
                    ' * 2 * 9 = 900.
                    AUX(0) = (SDI / 8) * 2 * Horas
                    ' When the daily rate is at or below SMG, the whole amount is exempt and slot
                    ' 2 stays zero.
                    If SDI <= SMG Then
                        AUX(1) = AUX(0)
                    Else
                        ' Otherwise half is exempt up to the cap. For example, with SMG 200 and
                        ' nExentos 2 the cap is 2000: 900 splits 450/450, while 5000 gives 2000
                        ' exempt and 3000 taxable.
                        If AUX(0) / 2 <= TopeCalculo Then
                            AUX(1) = AUX(0) / 2
                            AUX(2) = AUX(0) / 2
                        Else
                            AUX(1) = TopeCalculo
                            AUX(2) = AUX(0) - TopeCalculo
                        End If
                    End If
                End If
                Return AUX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days from SueldoDiario rather than the integrated rate. It applies the same
    ''' exempt split as the doubles helper, with a cap of SMG * 5 * nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SMG As Double
        Dim TopeCalculo As Double
        Dim AUX(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SMG = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    TopeCalculo = SMG * 5 * nExentos
                    ' Amount is SueldoDiario * 2 * days plus 20%. For example, 300 * 2 * 1 = 600
                    ' becomes 720.
                    AUX(0) = (.SueldoDiario) * 2 * Dias
                    AUX(0) += AUX(0) * 0.2
                    ' The comparison with SMG uses SueldoDiario. For example, with SMG 200 and
                    ' nExentos 2, 720 splits 360 exempt and 360 taxable, under the 2000 cap.
                    If .SueldoDiario <= SMG Then
                        AUX(1) = AUX(0)
                    Else
                        If AUX(0) / 2 <= TopeCalculo Then
                            AUX(1) = AUX(0) / 2
                            AUX(2) = AUX(0) / 2
                        Else
                            AUX(1) = TopeCalculo
                            AUX(2) = AUX(0) - TopeCalculo
                        End If
                    End If
                End If
                Return AUX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at SDI * 2 per day. It splits them into exempt and taxable parts the
    ''' same way, but with a cap based on the day count.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mconceptos As CLS_COLLECTION_CONCEPTOS, _
                               ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SDI As Double
        Dim SMG As Double
        Dim TopeCalculo As Double
        Dim AUX(3) As Double
        Try
            With mTRABAJADOR
                SDI = (mconceptos.Item("01").Total + mconceptos.Item("40").Total + mconceptos.Item("41").Total) / mconceptos.Item("DVIG").Total
                If Dias > 0 Then
                    SMG = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos is replaced by the days rounded up, so the argument passed in does
                    ' not set the cap. For example, 1.5 days gives 2 and a cap of SMG * 10, while
                    ' exactly 2 days stays 2.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    TopeCalculo = SMG * 5 * nExentos
                    ' For example, SDI 340 and 2 days give 1360. With SMG 200, the half of 680 is
                    ' under the 2000 cap, so 680 is exempt and 680 taxable.
                    AUX(0) = SDI * 2 * Dias
                    If SDI <= SMG Then
                        AUX(1) = AUX(0)
                    Else
                        If AUX(0) / 2 <= TopeCalculo Then
                            AUX(1) = AUX(0) / 2
                            AUX(2) = AUX(0) / 2
                        Else
                            AUX(1) = TopeCalculo
                            AUX(2) = AUX(0) - TopeCalculo
                        End If
                    End If
                End If
                Return AUX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        Finally
        End Try
    End Function

#End Region

#Region "13 ********************************************************** GRATIFICACIONES"

    ''' <summary>
    ''' Gratification "13" comes only from captured values. When not captured, its Total stays as it
    ''' was and only Exento and Gravado are reset.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim GRAT As CLS_CONCEPTO
        Try
            GRAT = mCONCEPTOS.Item("13")

            If GRAT.Capturado = True Then
                If GRAT.Cap1 <> 0 Then
                    ' Cap1 counts days at SueldoDiario, so 2 days at 300 gives 600. Cap2 and Cap3
                    ' are amounts taken as is.
                    GRAT.Total = GRAT.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf GRAT.Cap2 <> 0 Then
                    GRAT.Total = GRAT.Cap2
                ElseIf GRAT.Cap3 <> 0 Then
                    GRAT.Total = GRAT.Cap3
                Else
                    GRAT.Total = 0
                End If
            End If

            ' The gratification is fully taxable whether or not it was captured.
            GRAT.Exento = 0


            GRAT.Gravado = GRAT.Total - GRAT.Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "14 ********************************************************** RETROACTIVO"

    ''' <summary>
    ''' Retroactive pay "14" comes only from captured values. Cap1 is days at the integrated rate
    ''' and Cap2 or Cap3 are amounts. When not captured, the Total is kept.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SDI As Double 'SUELDO DIARIO INTEGRADO
        Dim RETRO As CLS_CONCEPTO
        Try
            RETRO = mCONCEPTOS.Item("14")

            If RETRO.Capturado = True Then
                If RETRO.Cap1 <> 0 Then 'SON DIAS
                    ' The rate uses "01", "40" and "41" as they stand. ProcesarCalculoNomina runs
                    ' the premium methods first, so for example (4500 + 300 + 300) / 15 = 340, and
                    ' 2 days give 680.
                    SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                    RETRO.Total = RETRO.Cap1 * SDI
                ElseIf RETRO.Cap2 <> 0 Then ' IMPORTE
                    RETRO.Total = RETRO.Cap2
                ElseIf RETRO.Cap3 <> 0 Then
                    RETRO.Total = RETRO.Cap3
                Else
                    RETRO.Total = 0
                End If
            End If


            ' The retroactive amount is fully taxable.
            RETRO.Exento = 0


            RETRO.Gravado = RETRO.Total - RETRO.Exento

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "19 ********************************************************** PRIMA DOMINICAL"

    ''' <summary>
    ''' Sunday premium "19": days times the integrated rate times the PrimaDominical factor. Each
    ''' day's exempt part is capped at the GetSalarioMinimo_ value, and the exempt amount is copied
    ''' to "EX19".
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SDI As Double 'SUELDO DIARIO INTEGRADO
        Dim Prima As CLS_CONCEPTO
        Dim sueldoMinimo As Double
        Try
            Prima = mCONCEPTOS.Item("19")
            ' sueldoMinimo is the per-day exempt limit used in each branch below.
            sueldoMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If Prima.Capturado = True Then
                SDI = 0


                'CANTIDAD DE DIAS DOMINICALES
                If Prima.Cap2 <> 0 Then
                    ' The DVIG check keeps the rate at 0 instead of dividing by zero days. In the
                    ' captured case Cap2 is tested before Cap1.
                    If mCONCEPTOS.Item("DVIG").Total > 0 Then SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                    '3.1.8.7
                    Prima.Total = Prima.Cap2 * SDI * gPARAMS02.PrimaDominical
                    ' For example, 2 days at rate 340 with a factor of 0.25 give 170. The cap is
                    ' 200 * 2 = 400, so all 170 is exempt and Gravado is 0.
                    If Prima.Total > sueldoMinimo * Prima.Cap2 Then
                        Prima.Exento = sueldoMinimo * Prima.Cap2
                        Prima.Gravado = Prima.Total - Prima.Exento
                    Else
                        Prima.Exento = Prima.Total
                        Prima.Gravado = Prima.Total - Prima.Exento
                    End If
                ElseIf Prima.Cap1 <> 0 Then
                    ' A captured Cap1 is used only when Cap2 is zero, with the same cap per day.
                    ' If both are zero, Total, Exento and Gravado keep their previous values.
                    If mCONCEPTOS.Item("DVIG").Total > 0 Then SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                    'dias a pagar
                    Prima.Total = Prima.Cap1 * SDI * gPARAMS02.PrimaDominical
                    If Prima.Total > sueldoMinimo * Prima.Cap1 Then
                        Prima.Exento = sueldoMinimo * Prima.Cap1
                        Prima.Gravado = Prima.Total - Prima.Exento
                    Else
                        Prima.Exento = Prima.Total
                        Prima.Gravado = Prima.Total - Prima.Exento
                    End If
                End If
            Else
                ' When not captured, the day count still comes from Cap2, so a zero Cap2 produces
                ' a zero premium.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                '3.1.8.7
                Prima.Total = Prima.Cap2 * SDI * gPARAMS02.PrimaDominical
                If Prima.Total > sueldoMinimo * Prima.Cap2 Then
                    Prima.Exento = sueldoMinimo * Prima.Cap2
                    Prima.Gravado = Prima.Total - Prima.Exento
                Else
                    Prima.Exento = Prima.Total
                    Prima.Gravado = Prima.Total - Prima.Exento
                End If
            End If
            ' "EX19" mirrors Exento in every path, including the case where a captured concept
            ' with zero Cap1 and Cap2 keeps an old Exento.
            mCONCEPTOS.Item("EX19").Total = Prima.Exento


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "20 ********************************************************** VACACIONES"

    ''' <summary>
    ''' Vacation pay "20" is days times an average daily rate that includes concepts "23" and "24".
    ''' A captured day count is also written to "DIAS" so later day-based formulas use it.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SUELDOPROMEDIOizq As Double
        Dim VACA As CLS_CONCEPTO
        Try
            VACA = mCONCEPTOS.Item("20")

            If VACA.Capturado = True Then

                If VACA.Cap1 <> 0 Then
                    ' Writing "DIAS" here changes the divisor base for "45", "49" and the
                    ' provisions, and the day count that p_21 uses with a captured Cap3.
                    mCONCEPTOS.Item("DIAS").Total = VACA.Cap1

                    ' The average is ("01" + "40" + "41" + "23" + "24") / DVIG. For example, (4500
                    ' + 300 + 300 + 200 + 100) / 15 = 360, so 6 days give 2160.
                    SUELDOPROMEDIOizq = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                                         mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total

                    VACA.Total = VACA.Cap1 * SUELDOPROMEDIOizq

                ElseIf VACA.Cap2 <> 0 Then 'IMPORTE
                    VACA.Total = VACA.Cap2
                ElseIf VACA.Cap3 <> 0 Then
                    VACA.Total = VACA.Cap3
                Else
                    VACA.Total = 0
                End If

            Else
                'DIAS X

                If mCONCEPTOS.Item("DIAS").Total > 0 Then
                    If mCONCEPTOS.Item("DVIG").Total > 0 Then
                        SUELDOPROMEDIOizq = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                                             mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total
                    Else
                        ' With no DVIG days the average falls back to SueldoDiario, avoiding a
                        ' division by zero.
                        SUELDOPROMEDIOizq = mTRABAJADOR.SueldoDiario
                    End If
                    VACA.Total = mCONCEPTOS.Item("DIAS").Total * SUELDOPROMEDIOizq
                End If

            End If

            'ACTA 3.1.9
            VACA.Exento = 0
            ' Vacation pay is fully taxable.
            VACA.Gravado = VACA.Total - VACA.Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "21 ********************************************************** PRIMA VACACIONAL"

    ''' <summary>
    ''' Vacation premium "21". It works out the amount, then an exempt part limited to 15 times the
    ''' GetSalarioMinimo_ value per year, using what "EX21" already accumulated this year in
    ''' mCONCEPTOsANUALES. The exempt amount is copied to "EX21" in the current concepts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOsANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SOBRESUELDO As Double
        Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOsANUALES
        Dim PrimaVaca As CLS_CONCEPTO, EX21 As CLS_CONCEPTO
        Dim ExentoMaximo As Double
        Try

            PrimaVaca = mCONCEPTOS.Item("21")
            ' This is the yearly exempt ceiling. For example, a GetSalarioMinimo_ value of 200
            ' gives 3000.
            ExentoMaximo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            If PrimaVaca.Capturado = True Then

                If PrimaVaca.Cap1 <> 0 Then
                    SOBRESUELDO = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                                   mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total

                    ' A captured Cap1 is days at the same average rate used by p_20_VACACIONES_.
                    ' For example, 3 days at 360 gives 1080.
                    PrimaVaca.Total = PrimaVaca.Cap1 * SOBRESUELDO * 1

                ElseIf PrimaVaca.Cap2 <> 0 Then 'IMPORTE
                    PrimaVaca.Total = PrimaVaca.Cap2
                ElseIf PrimaVaca.Cap3 <> 0 Then
                    ' A captured Cap3 multiplies "DIAS" times the average directly, so it must be
                    ' a fraction. For example, 0.25 with 6 days at 360 gives 540, while 25 would
                    ' give 54000.
                    Dim PORCENTAJE As Double = PrimaVaca.Cap3
                    SOBRESUELDO = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                                   mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total

                    PrimaVaca.Total = mCONCEPTOS.Item("DIAS").Total * SOBRESUELDO * PORCENTAJE
                Else
                    PrimaVaca.Total = 0
                End If
            Else
                SOBRESUELDO = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                               mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total) / mCONCEPTOS.Item("DVIG").Total
                ' When not captured, the premium is the vacation total times the worker's
                ' PrestacionPrimaVacacional. It depends on p_20_VACACIONES_ running first.
                PrimaVaca.Total = mCONCEPTOS.Item("20").Total * mTRABAJADOR.PrestacionPrimaVacacional
            End If

            ' With annual data, the exempt allowance left for this year is used instead of the
            ' full ceiling.
            If Not mCONCEPTOsANUALES Is Nothing Then
                EX21 = MANUALES.Item("EX21")
                Dim AMontoMensual As Double
                ' In the first period of the year nothing has been used yet, so the whole ceiling
                ' is available.
                If mPERIODO.IsAnioInicio Then
                    AMontoMensual = ExentoMaximo
                Else
                    Dim MANTERIOR As String = ExentoMaximo.ToString
                    ' The ceiling and the accumulation are compared as text. Values that print the
                    ' same count as fully used, and anything else leaves ceiling minus
                    ' accumulation.
                    If MANTERIOR = EX21.AcumuladoAnual.ToString Then
                        AMontoMensual = 0
                    Else
                        AMontoMensual = ExentoMaximo - EX21.AcumuladoAnual
                    End If
                End If
                ' A negative remainder, once the accumulation passes the ceiling, is clamped to 0.
                AMontoMensual = IIf(AMontoMensual > 0, AMontoMensual, 0)
                ' For example, a ceiling of 3000 with 2500 used leaves 500. A total of 1200 then
                ' gets 500 exempt and 700 taxable, while a total of 300 would be fully exempt.
                If AMontoMensual > PrimaVaca.Total Then
                    PrimaVaca.Exento = PrimaVaca.Total
                    PrimaVaca.Gravado = PrimaVaca.Total - PrimaVaca.Exento
                Else
                    If AMontoMensual > 0 Then
                        PrimaVaca.Exento = AMontoMensual
                        PrimaVaca.Gravado = PrimaVaca.Total - PrimaVaca.Exento
                    Else
                        ' When nothing is left, Exento is set to 0.01, not 0, and Gravado is the
                        ' Total minus 0.01.
                        PrimaVaca.Exento = 0.01
                        PrimaVaca.Gravado = PrimaVaca.Total - PrimaVaca.Exento
                    End If
                End If
            Else
                ' Without annual data, the exempt part is the smaller of the Total and the full
                ' ceiling.
                If ExentoMaximo > PrimaVaca.Total Then
                    PrimaVaca.Exento = PrimaVaca.Total
                    PrimaVaca.Gravado = PrimaVaca.Total - PrimaVaca.Exento
                Else
                    PrimaVaca.Exento = ExentoMaximo
                    PrimaVaca.Gravado = PrimaVaca.Total - PrimaVaca.Exento
                End If
            End If
            mCONCEPTOS.Item("EX21").Total = PrimaVaca.Exento

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "22 ********************************************************** BONO POR EFICIENCIA"

    ''' <summary>
    ''' Bonus "22" comes only from captured values, the first non-zero of Cap1, Cap2 and Cap3, or 0.
    ''' When not captured, its Total is left as it was. It is fully taxable.
    ''' </summary>
    Public Function p_22_BONoEFICIENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EFIC As CLS_CONCEPTO
        Try
            EFIC = mCONCEPTOS.Item("22")

            If EFIC.Capturado = True Then
                If EFIC.Cap1 <> 0 Then
                    EFIC.Total = EFIC.Cap1
                ElseIf EFIC.Cap2 <> 0 Then
                    EFIC.Total = EFIC.Cap2
                ElseIf EFIC.Cap3 <> 0 Then
                    EFIC.Total = EFIC.Cap3
                Else
                    EFIC.Total = 0
                End If

            Else

            End If


            EFIC.Exento = 0


            EFIC.Gravado = EFIC.Total - EFIC.Exento

        Catch ex As Exception
            MessageBox.Show("p_22_BONoEFICIENCIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "23 ********************************************************** BONO POR CUMPLIMIENTO"

    ''' <summary>
    ''' Bonus "23" follows the same capture-only rule. Its Total feeds the averages in
    ''' p_20_VACACIONES_, p_21_PRIMA_VACACIONAL_ and the vouchers base, so it runs before them in
    ''' ProcesarCalculoNomina.
    ''' </summary>
    Public Function p_23_BONoCUMPLIMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EFIC As CLS_CONCEPTO
        Try
            EFIC = mCONCEPTOS.Item("23")

            If EFIC.Capturado = True Then
                If EFIC.Cap1 <> 0 Then
                    EFIC.Total = EFIC.Cap1
                ElseIf EFIC.Cap2 <> 0 Then
                    EFIC.Total = EFIC.Cap2
                ElseIf EFIC.Cap3 <> 0 Then
                    EFIC.Total = EFIC.Cap3
                Else
                    EFIC.Total = 0
                End If

            Else


            End If


            EFIC.Exento = 0


            EFIC.Gravado = EFIC.Total - EFIC.Exento

        Catch ex As Exception
            MessageBox.Show("p_23_BONoCUMPLIMIENTO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "24 ********************************************************** BONO POR EXITO"

    ''' <summary>
    ''' Bonus "24" follows the same capture-only rule and feeds the same averages as "23".
    ''' </summary>
    Public Function p_24_BONoEXITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EFIC As CLS_CONCEPTO
        Try
            EFIC = mCONCEPTOS.Item("24")

            If EFIC.Capturado = True Then
                If EFIC.Cap1 <> 0 Then
                    EFIC.Total = EFIC.Cap1
                ElseIf EFIC.Cap2 <> 0 Then
                    EFIC.Total = EFIC.Cap2
                ElseIf EFIC.Cap3 <> 0 Then
                    EFIC.Total = EFIC.Cap3
                Else
                    EFIC.Total = 0
                End If

            Else


            End If


            EFIC.Exento = 0


            EFIC.Gravado = EFIC.Total - EFIC.Exento

        Catch ex As Exception
            MessageBox.Show("p_24_BONoEXITO_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "25 ********************************************************** BENEFICIO 2009"

    ''' <summary>
    ''' Concept "25": a captured Cap1 is a percentage of "01", and Cap2 or Cap3 are amounts. When
    ''' not captured, its Total is kept. It is fully taxable.
    ''' </summary>
    Public Function p_25_BENEFICIo2009_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CON As CLS_CONCEPTO
        Try
            CON = mCONCEPTOS.Item("25")

            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then ' porcentaje
                    ' For example, Cap1 10 with "01" at 4500 gives 450. This needs p_01_SUELDO_ to
                    ' have run first.
                    CON.Total = CON.Cap1 / 100 * mCONCEPTOS.Item("01").Total
                ElseIf CON.Cap2 <> 0 Then 'importe
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If

            Else

            End If


            CON.Exento = 0


            CON.Gravado = CON.Total - CON.Exento

        Catch ex As Exception
            MessageBox.Show("p_25_BENEFICIo2009_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "30 ********************************************************** AGUINALDO"

    ''' <summary>
    ''' Year-end bonus "30", paid from the year's accumulated average daily pay. Its exempt part is
    ''' limited to 30 times the GetSalarioMinimo_ value per year, less what "EX30" already
    ''' accumulated. It is Overridable, so a subclass may replace it.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SUELDOPROMEDIO As Double
        Dim AGUI As CLS_CONCEPTO

        Dim EXENTOMAXIMODif As Double
        Try
            AGUI = mCONCEPTOS.Item("30")

            If AGUI.Capturado = True Then

                If AGUI.Cap1 <> 0 Then 'DIAS
                    ' The DVIG accumulation is tested first. If it is zero the average stays 0
                    ' instead of dividing by zero.
                    SUELDOPROMEDIO = mANUALES("DVIG").AcumuladoAnual
                    If SUELDOPROMEDIO <> 0 Then
                        ' The average is the accumulated "01", "40", "41", "22", "23" and "24"
                        ' over the accumulated DVIG days. For example, 108000 over 360 days gives
                        ' 300.
                        SUELDOPROMEDIO = (mANUALES.Item("01").AcumuladoAnual + mANUALES.Item("40").AcumuladoAnual + _
                                          mANUALES.Item("41").AcumuladoAnual + mANUALES.Item("22").AcumuladoAnual + _
                                          mANUALES.Item("23").AcumuladoAnual + mANUALES.Item("24").AcumuladoAnual) / _
                                          mANUALES.Item("DVIG").AcumuladoAnual
                    End If

                    ' The average is stored in Cap3, where later runs can see it. 15 days at 300
                    ' give 4500.
                    AGUI.Cap3 = SUELDOPROMEDIO
                    AGUI.Total = AGUI.Cap1 * SUELDOPROMEDIO

                ElseIf AGUI.Cap2 <> 0 Then 'IMPORTE
                    AGUI.Total = AGUI.Cap2
                ElseIf AGUI.Cap3 <> 0 Then 'IMPORTE
                    AGUI.Total = AGUI.Cap3
                Else
                    AGUI.Total = 0

                End If
            Else
                ''DIAS X
                If mPERIODO.IsAguinaldo = True Then
                    ' When not captured, the bonus is computed only in a period flagged
                    ' IsAguinaldo, and the days still come from Cap1. In other periods the Total
                    ' is kept.
                    SUELDOPROMEDIO = mANUALES("DVIG").AcumuladoAnual
                    If SUELDOPROMEDIO <> 0 Then
                        SUELDOPROMEDIO = (mANUALES.Item("01").AcumuladoAnual + mANUALES.Item("40").AcumuladoAnual + _
                                          mANUALES.Item("41").AcumuladoAnual + mANUALES.Item("22").AcumuladoAnual + _
                                          mANUALES.Item("23").AcumuladoAnual + mANUALES.Item("24").AcumuladoAnual) / _
                                          mANUALES.Item("DVIG").AcumuladoAnual
                    End If

                    AGUI.Cap3 = SUELDOPROMEDIO
                    AGUI.Total = AGUI.Cap1 * SUELDOPROMEDIO

                End If
            End If
            'Calcular_ExentoyGrAvado_ACTAS
            EXENTOMAXIMODif = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' mANUALES is read here without a Nothing check. A Nothing argument makes this line
            ' throw, and the catch shows the message.
            EXENTOMAXIMODif -= mANUALES.Item("EX30").AcumuladoAnual

            ' For example, a GetSalarioMinimo_ value of 200 gives 6000, less 1000 already exempt,
            ' leaving 5000. A bonus of 8000 then splits 5000 exempt and 3000 taxable.
            EXENTOMAXIMODif = IIf(EXENTOMAXIMODif < 0, 0, EXENTOMAXIMODif)
            If AGUI.Total > EXENTOMAXIMODif Then
                AGUI.Exento = EXENTOMAXIMODif
                AGUI.Gravado = AGUI.Total - AGUI.Exento
            Else
                AGUI.Exento = AGUI.Total
                AGUI.Gravado = AGUI.Total - AGUI.Exento
            End If

            mCONCEPTOS.Item("EX30").Total = AGUI.Exento
            ' PGR2 is added to here, but c_PGR1_PERCEPCION_GRAVADA_ rebuilds PGR2 from Gravado
            ' values when it runs afterwards in ProcesarCalculoNomina and
            ' ProcesarCalculoAguinaldo.
            mCONCEPTOS.Item("PGR2").Total += AGUI.Gravado
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "31 ********************************************************** PTU PAGO"

    ''' <summary>
    ''' Profit-sharing payment "31". A captured value sets its Total. The exempt part, up to 15
    ''' times the GetSalarioMinimo_ value, goes to "EX31", and the rest is added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The leading dots refer to the innermost With, mCONCEPTOS. The outer With
                        ' blocks on the worker and period are not used by any member access here.
                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        ' For example, a GetSalarioMinimo_ value of 200 gives a 3000 ceiling.
                        Dim EXENTOMAXIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' A total of 5000 sets "EX31" to 3000 and adds 2000 to PGR3. A total of
                        ' 2500 is fully exempt and adds 0.
                        If .Item("31").Total > EXENTOMAXIMO Then
                            .Item("EX31").Total = EXENTOMAXIMO
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = EXENTOMAXIMO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "31A ********************************************************** COMPENSACION"

    ''' <summary>
    ''' Compensation "31A" takes the first non-zero Cap without checking Capturado. If all are zero
    ''' it keeps its Total, which is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                ' Each call adds to PGR1, so calling this twice in one run would count the amount
                ' twice.
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "31B ********************************************************** GARANTIA DE 15%"

    ''' <summary>
    ''' Guarantee "31B" follows the same pattern as "31A": the first non-zero Cap or the existing
    ''' Total, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32B ********************************************************** Gratificacion Retiro"

    ''' <summary>
    ''' Retirement gratification "32B": a captured Cap1 or Cap2 is the amount, and Cap3 is not read.
    ''' The Total, captured or not, is added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "40 ********************************************************** Premio Puntualidad"

    ''' <summary>
    ''' Punctuality premium "40": captured values or a percentage of "01" chosen by worker type. It
    ''' feeds the integrated daily rate used by overtime, retroactive, vacation and late-arrival
    ''' formulas.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EFIC As CLS_CONCEPTO
        Try
            EFIC = mCONCEPTOS.Item("40")

            If EFIC.Capturado = True Then
                If EFIC.Cap1 <> 0 Then
                    EFIC.Total = EFIC.Cap1
                ElseIf EFIC.Cap2 <> 0 Then
                    EFIC.Total = EFIC.Cap2
                ElseIf EFIC.Cap3 <> 0 Then
                    EFIC.Total = EFIC.Cap3
                Else
                    EFIC.Total = 0
                End If
            Else
                ' A worker type whose trimmed text starts with "C" uses the Cp factor, and any
                ' other type, including an empty one, uses Sp. For example, "01" at 4500 with a
                ' factor of 0.1 gives 450.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    EFIC.Total = mCONCEPTOS.Item("01").Total * (gPARAMS02.PremioPuntualidadCp)
                Else
                    EFIC.Total = mCONCEPTOS.Item("01").Total * (gPARAMS02.PremioPuntualidadSp)
                End If
            End If
            EFIC.Exento = 0

            EFIC.Gravado = EFIC.Total - EFIC.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "41 ********************************************************** Premio Asistencia"

    ''' <summary>
    ''' Attendance premium "41" mirrors "40", with its own pair of factors, and feeds the same
    ''' integrated daily rate.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim EFIC As CLS_CONCEPTO
        Try

            EFIC = mCONCEPTOS.Item("41")

            If EFIC.Capturado = True Then
                If EFIC.Cap1 <> 0 Then
                    EFIC.Total = EFIC.Cap1
                ElseIf EFIC.Cap2 <> 0 Then
                    EFIC.Total = EFIC.Cap2
                ElseIf EFIC.Cap3 <> 0 Then
                    EFIC.Total = EFIC.Cap3
                Else
                    EFIC.Total = 0
                End If

            Else

                ' The same first-letter test as in "40" picks between PremioAsistenciaCp and
                ' PremioAsistenciaSp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    EFIC.Total = mCONCEPTOS.Item("01").Total * (gPARAMS02.PremioAsistenciaCp)
                Else
                    EFIC.Total = mCONCEPTOS.Item("01").Total * (gPARAMS02.PremioAsistenciaSp)
                End If


            End If


            EFIC.Exento = 0


            EFIC.Gravado = EFIC.Total - EFIC.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "42 ********************************************************** FONDO DE AHORRO"

    ''' <summary>
    ''' Savings fund "42": captured values, or a percentage of "01" limited by a ceiling tied to the
    ''' GetSalarioMinimo_ value and the DVIG days. The whole amount is exempt and copied to "EX42".
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim FahorroPorcenjate As Double
        Dim MontoMaximo As Double
        Dim ConceptoFondoAhorro As CLS_CONCEPTO
        Dim SMG As Double

        Try
            ConceptoFondoAhorro = mCONCEPTOS.Item("42")
            'CAMBIO DE FORMULA SEGUN ACTA 3.1.6
            SMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The two steps reduce to SMG * 10 * 0.13 * DVIG, because the 30.4166 factor cancels.
            ' For example, SMG 200 and 15 days give 3900.
            MontoMaximo = SMG * 30.4166 * 10 * 0.13 '13% DEL AÑO
            MontoMaximo = MontoMaximo / 30.4166 * mCONCEPTOS.Item("DVIG").Total
            If ConceptoFondoAhorro.Capturado = True Then
                If ConceptoFondoAhorro.Cap1 <> 0 Then
                    ConceptoFondoAhorro.Total = ConceptoFondoAhorro.Cap1
                ElseIf ConceptoFondoAhorro.Cap2 <> 0 Then
                    ConceptoFondoAhorro.Total = ConceptoFondoAhorro.Cap2
                ElseIf ConceptoFondoAhorro.Cap3 <> 0 Then
                    ConceptoFondoAhorro.Total = ConceptoFondoAhorro.Cap3
                Else
                    ConceptoFondoAhorro.Total = 0
                End If
            Else
                ' The percentage comes from the worker-type factor. A non-zero numeric Referencia
                ' replaces it, read by Val from its leading number, so text that does not start
                ' with a number leaves the factor in place.
                FahorroPorcenjate = IIf(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C", gPARAMS02.FondoAhorroCp, gPARAMS02.FondoAhorroSp)
                ConceptoFondoAhorro.Total = mCONCEPTOS.Item("01").Total * FahorroPorcenjate
                If Val(mTRABAJADOR.Referencia) <> 0 Then ConceptoFondoAhorro.Total = mCONCEPTOS.Item("01").Total * Val(mTRABAJADOR.Referencia)

                'Calcular_ExentoyGrAvado_ACTAS
                If ConceptoFondoAhorro.Total > MontoMaximo Then 'Tope de Fondo de Ahorro
                    ' Only the calculated amount is limited by the ceiling. A captured amount
                    ' passes through unchanged.
                    ConceptoFondoAhorro.Total = MontoMaximo
                End If
            End If
            ' Every "42" amount, captured or not, is exempt, so its Gravado is 0.
            ConceptoFondoAhorro.Exento = ConceptoFondoAhorro.Total
            ConceptoFondoAhorro.Gravado = ConceptoFondoAhorro.Total - ConceptoFondoAhorro.Exento
            mCONCEPTOS.Item("EX42").Total = ConceptoFondoAhorro.Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "44 ********************************************************** Devolucion Fondo de Ahorro"
    ''' <summary>
    ''' Worker savings refund "44": captured values, or the yearly accumulation of "54". Both Exento
    ''' and Gravado are forced to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Concept As CLS_CONCEPTO
        Try
            Concept = mCONCEPTOS.Item("44")

            If Concept.Capturado = True Then
                If Concept.Cap1 <> 0 Then
                    Concept.Total = Concept.Cap1
                ElseIf Concept.Cap2 <> 0 Then
                    Concept.Total = Concept.Cap2
                ElseIf Concept.Cap3 <> 0 Then
                    Concept.Total = Concept.Cap3
                Else
                    Concept.Total = 0
                End If
            Else
                ' This reads MANUALES, a name declared outside this method, not the mANUALES
                ' argument passed in.
                Concept.Total = MANUALES.Item("54").AcumuladoAnual
            End If


            Concept.Exento = 0

            Concept.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company savings refund "44A": captured values, or the yearly accumulation of "54A" read
    ''' through the same outside MANUALES name.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Concept As CLS_CONCEPTO
        Try
            Concept = mCONCEPTOS.Item("44A")

            If Concept.Capturado = True Then
                If Concept.Cap1 <> 0 Then
                    Concept.Total = Concept.Cap1
                ElseIf Concept.Cap2 <> 0 Then
                    Concept.Total = Concept.Cap2
                ElseIf Concept.Cap3 <> 0 Then
                    Concept.Total = Concept.Cap3
                Else
                    Concept.Total = 0
                End If
            Else
                Concept.Total = MANUALES.Item("54A").AcumuladoAnual
            End If


            Concept.Exento = 0

            Concept.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Remaining worker refund "44B": what "54" accumulated this year minus what "44B" already
    ''' paid. For example, 5000 - 2000 gives 3000.
    ''' </summary>
    Public Function p_44B_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Concept As CLS_CONCEPTO
        Try
            Concept = mCONCEPTOS.Item("44B")

            If Concept.Capturado = True Then
                If Concept.Cap1 <> 0 Then
                    Concept.Total = Concept.Cap1
                ElseIf Concept.Cap2 <> 0 Then
                    Concept.Total = Concept.Cap2
                ElseIf Concept.Cap3 <> 0 Then
                    Concept.Total = Concept.Cap3
                Else
                    Concept.Total = 0
                End If
            Else
                Concept.Total = MANUALES.Item("54").AcumuladoAnual - MANUALES.Item("44B").AcumuladoAnual
            End If


            Concept.Exento = 0

            Concept.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44B_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Remaining company refund "44C": the yearly "54A" accumulation minus what "44C" already paid.
    ''' </summary>
    Public Function p_44C_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Concept As CLS_CONCEPTO
        Try
            Concept = mCONCEPTOS.Item("44C")

            If Concept.Capturado = True Then
                If Concept.Cap1 <> 0 Then
                    Concept.Total = Concept.Cap1
                ElseIf Concept.Cap2 <> 0 Then
                    Concept.Total = Concept.Cap2
                ElseIf Concept.Cap3 <> 0 Then
                    Concept.Total = Concept.Cap3
                Else
                    Concept.Total = 0
                End If
            Else
                Concept.Total = MANUALES.Item("54A").AcumuladoAnual - MANUALES.Item("44C").AcumuladoAnual
            End If


            Concept.Exento = 0

            Concept.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "45 ********************************************************** VALE DE DESPENSA"

    ''' <summary>
    ''' Grocery vouchers "45", a percentage of the regular earnings. The result is limited by a
    ''' per-day amount, rounded to whole units, and split into an exempt part up to the
    ''' GetSalarioMinimo_ value per day, which is copied to "EX49".
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim VD As Double
        Dim VDdias As CLS_CONCEPTO
        Dim SMG As Double
        Dim PCoVales As Double
        Dim DiasVigente As Double

        Try

            VDdias = mCONCEPTOS.Item("45")

            ' Worked days plus vacation days. The result is used both for the upper limit and for
            ' the exempt cap.
            DiasVigente = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total


            SMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' This per-day multiplier sets the upper limit for the voucher amount. With 15 days
            ' the limit is 15 times this value.
            PCoVales = 18.066666666666666 * DiasVigente
            ' The base includes "22", "23" and "24" besides "01", "40" and "41", so all six must
            ' be computed before this runs.
            VD = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total + _
                 mCONCEPTOS.Item("22").Total + mCONCEPTOS.Item("23").Total + mCONCEPTOS.Item("24").Total

            If VDdias.Capturado = True Then
                If VDdias.Cap1 <> 0 Then
                    VDdias.Total = VDdias.Cap1
                ElseIf VDdias.Cap2 <> 0 Then
                    VDdias.Total = VDdias.Cap2
                ElseIf VDdias.Cap3 <> 0 Then
                    VDdias.Total = VDdias.Cap3
                Else
                    VDdias.Total = 0
                End If
            Else
                ' When not captured, the amount is the base times the Cp or Sp factor, chosen by
                ' the first letter of the worker type.
                VDdias.Total = IIf(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C", VD * gPARAMS02.ValesDespensaCp, VD * gPARAMS02.ValesDespensaSp)
            End If

            ' The upper limit applies to captured amounts as well.
            If VDdias.Total > PCoVales Then
                VDdias.Total = PCoVales
            End If

            ' Only a fraction above 0.5 rounds up. For example, 123.51 becomes 124, but 123.5
            ' becomes 123.
            If VDdias.Total - Decimal.Truncate(VDdias.Total) > 0.5 Then
                VDdias.Total = Decimal.Truncate(VDdias.Total) + 1
            Else
                VDdias.Total = Decimal.Truncate(VDdias.Total)
            End If
            'calcular exentoygravado
            Dim EXDE As Double = SMG * DiasVigente
            ' For example, SMG 200 with 15 days allows 3000 exempt, so an amount of 3200 splits
            ' 3000/200.
            If VDdias.Total > EXDE Then
                VDdias.Exento = EXDE
                VDdias.Gravado = VDdias.Total - VDdias.Exento
            Else
                VDdias.Exento = VDdias.Total
                VDdias.Gravado = VDdias.Total - VDdias.Exento
            End If

            ' "EX49" receives this exempt amount. c_49_PREVISION_SOCIAL_ also writes "EX49", so
            ' whichever runs last decides its value.
            mCONCEPTOS.Item("EX49").Total = VDdias.Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51X ********************************************************** REGLAMENTO 86"

    ''' <summary>
    ''' Tax on profit sharing "31" when its Reglamento is 86. The taxable part is spread as a
    ''' monthly share, the extra tax from adding that share to a month's salary is found, and that
    ''' rate is applied to the whole taxable part. The result is added to "51".
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SueldoMensual As Double, OtrasPercepciones As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasDelMes As Integer
        Dim ISPTSueldo As New CLS_IMPUESTOS
        Dim ISPTSueldoMasOtras As New CLS_IMPUESTOS
        Dim ISPTReg86 As New CLS_IMPUESTOS

        Dim Decreccion As Double, Porcentaje As Double, Impuesto As Double
        Dim AConsiderarAAguinaldo As Double
        Dim AConsiderarCompleto As Double
        Try
            ' The month is the real length of the period's starting month.
            DiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoMensual = mTRABAJADOR.SueldoDiario * DiasDelMes
            'CALCULO DEL ISPT DEL SUELDO SOLO 
            ISPTSueldo.CalculoReglamento113_(SueldoMensual)


            ' For any other Reglamento the tax added is 0.
            If mCONCEPTOS.Item("31").Reglamento = 86 Then
                OtrasPercepciones = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                ' For example, a taxable part of 3650 gives 3650 / 365 * 30.4 = 304. If
                ' CalculoReglamento113_ yields 30 more tax on 9304 than on 9000, the rate is 30 /
                ' 304, and the tax is 3650 * 30 / 304, about 360.20.
                AConsiderarAAguinaldo = OtrasPercepciones / 365 * 30.4
                AConsiderarCompleto = SueldoMensual + AConsiderarAAguinaldo
                'CALCULO DEL IMPUESTO SOBRE EL SUELDO MAS AGUI
                ISPTSueldoMasOtras.CalculoReglamento113_(AConsiderarCompleto)
                'DEL PERIODO ACTUAL DIFERENCIA DE ISPT
                Decreccion = ISPTSueldoMasOtras.ISPT - ISPTSueldo.ISPT
                If AConsiderarAAguinaldo <> 0 Then
                    Porcentaje = Decreccion / AConsiderarAAguinaldo
                    Impuesto = OtrasPercepciones * Porcentaje
                Else
                    Impuesto = 0
                End If
            Else
                Impuesto = 0
            End If
            ' The tax is added with +=, so it stacks on what d_51_ISPT_ already placed in "51" in
            ' ProcesarCalculoPTU.
            mCONCEPTOS.Item("51").Total += Impuesto
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51 ********************************************************** ISPT"

    ''' <summary>
    ''' Income tax from a named table: tax and subsidy on PGR1 go into "IMP1" and "CRED", and their
    ''' difference goes into "51" or, when negative, into "51A". Captured values on "51" or "51A"
    ''' then override. It is Overridable.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim BASEGRAVABLE As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIODOISPt As CLS_PERIODO = mPERIODO
        Dim IMPU As Double
        Dim AuxSubsidio As Double
        Dim Impu2 As Double
        Try
            With CONCEPTOS
                ' PGR1 must already hold this period's taxable earnings from
                ' c_PGR1_PERCEPCION_GRAVADA_.
                BASEGRAVABLE = .Item("PGR1").Total
                'Calculo de imponible
                IMPU = 0
                'Calculo de subsidio
                AuxSubsidio = 0

                ' A zero or negative base skips the table lookups and leaves both tax and subsidy
                ' at 0.
                If BASEGRAVABLE > 0 Then
                    'impuesto
                    IMPU = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASEGRAVABLE)
                    'Subsidio
                    AuxSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASEGRAVABLE)
                End If

                CONCEPTOS.Item("IMP1").Total = IMPU
                CONCEPTOS.Item("CRED").Total = AuxSubsidio

                ' A positive difference goes to "51" and a negative one to "51A" as a negative
                ' number. An exact zero changes neither, so both keep their earlier values.
                Impu2 = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
                If Impu2 > 0 Then
                    CONCEPTOS.Item("51").Total = Impu2
                    CONCEPTOS.Item("51A").Total = 0
                ElseIf Impu2 < 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = Impu2
                End If


                ' A captured "51" clears "51A" and takes the first non-zero Cap. With all Caps
                ' zero, "51" keeps the computed value.
                If .Item("51").Capturado = True Then
                    CONCEPTOS.Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' This check runs after the "51" check. If both are captured, "51A" wins and "51"
                ' ends at 0.
                If .Item("51A").Capturado = True Then
                    CONCEPTOS.Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax by projection. The taxable income so far this month is scaled to a
    ''' DiasProyecta-day period, the tables are applied to that projection, the result is scaled
    ''' back to the days actually paid, and amounts already withheld this month are subtracted. It
    ''' is Overridable.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim BASEGRAVABLE As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIODOISPt As CLS_PERIODO = mPERIODO
        Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Impu2 As Double
        Dim Tabla113 As CLS_TABLAS_IMPUESTOS
        Dim Tabla114 As CLS_TABLAS_IMPUESTOS
        Dim Tabla115 As CLS_TABLAS_IMPUESTOS
        Dim LimInf113 As Double, LimInf114 As Double
        Dim CuotaFij113 As Double, CuotaFij114 As Double, CuotaFij115 As Double
        Dim Factor113 As Double, Factor114 As Double
        Dim AImpuesto113 As Double
        Dim AGImpuestoPicSub As Double
        Dim INPU As Double

        Dim DiasDelPeriodo As Double, DiasPendientes As Double
        Try
            With CONCEPTOS
                ' DiasDelPeriodo is the projection length. Tax table amounts are read for a period
                ' of this many days.
                DiasDelPeriodo = CDbl(gPARAMS02.DiasProyecta)
                ' Days paid now are DVIG plus DPEND, and INPU adds the days already paid earlier
                ' in the month from the monthly accumulations.
                DiasPendientes = .Item("DVIG").Total + .Item("DPEND").Total
                INPU = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                ' In the first period of a month, only this period's PGR1 is projected. With no
                ' days, the base is 0.
                If mPERIODO.IsMesInicio Then
                    If DiasPendientes > 0 Then
                        BASEGRAVABLE = ((.Item("PGR1").Total / DiasPendientes) * DiasDelPeriodo)
                    Else
                        BASEGRAVABLE = 0
                    End If
                Else
                    ' Later in the month, earlier PGR1 is added. For example, (5000 + 4500) / (15
                    ' + 15) * 30 gives 9500.
                    BASEGRAVABLE = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual

                    If DiasPendientes + INPU <> 0 Then
                        BASEGRAVABLE = (BASEGRAVABLE / (DiasPendientes + INPU))
                        BASEGRAVABLE = BASEGRAVABLE * DiasDelPeriodo
                    Else
                        BASEGRAVABLE = 0
                    End If
                End If

                ' A captured PGR1 amount replaces the base, divided by DiasPendientes only. This
                ' path has no zero-day guard, unlike the paths above.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BASEGRAVABLE = (.Item("PGR1").Total / DiasPendientes) * DiasDelPeriodo
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    BASEGRAVABLE = (.Item("PGR1").Total / DiasPendientes) * DiasDelPeriodo
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    BASEGRAVABLE = (.Item("PGR1").Total / DiasPendientes) * DiasDelPeriodo
                End If
                'region para calcular el impuesto
                'OBTENCION DEL IMPUESTO BRUTO DE LA PROYECCION
                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASEGRAVABLE)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASEGRAVABLE)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASEGRAVABLE)

                LimInf113 = Tabla113.LimiteInferior
                CuotaFij113 = Tabla113.CuotaFija
                Factor113 = Tabla113.Excedente / 100

                ' Bracket tax is (base - lower limit) * rate + fixed fee. For example, (9500 -
                ' 8000) * 0.10 + 500 = 650.
                AImpuesto113 = ((BASEGRAVABLE - LimInf113) * Factor113) + CuotaFij113

                ' For the first period of a month, the projected tax is scaled to the days paid,
                ' so 650 / 30 * 15 = 325.
                If mPERIODO.IsMesInicio Then
                    .Item("IMP1").Total = ((AImpuesto113 / DiasDelPeriodo) * DiasPendientes)
                Else
                    ' Later in the month, the tax for all days so far is computed and the "IMP1"
                    ' already accumulated this month is subtracted, so only this period's share is
                    ' posted.
                    .Item("IMP1").Total = ((AImpuesto113 / DiasDelPeriodo) * (DiasPendientes + INPU)) - mANUALES.Item("IMP1").AcumuladoMensual
                End If


                'DE ESE IMPUESTO BRUTO SE CALCULA EL SUBSIDIO
                LimInf114 = Tabla114.LimiteInferior
                CuotaFij114 = Tabla114.CuotaFija
                Factor114 = Tabla114.Excedente / 100
                ' The 114 subsidy is applied to the bracket excess times the 113 rate, plus its
                ' fixed fee, and then times FactorSubcidio. The unfactored remainder goes to
                ' "SUBN".
                AGImpuestoPicSub = ((BASEGRAVABLE - LimInf114) * Factor113 * Factor114 + CuotaFij114) * gPARAMS02.FactorSubcidio

                If mPERIODO.IsMesInicio Then
                    .Item("SUBS").Total = ((AGImpuestoPicSub / DiasDelPeriodo) * (DiasPendientes))
                    .Item("SUBN").Total = ((BASEGRAVABLE - LimInf114) * Factor113 * Factor114 + CuotaFij114 - AGImpuestoPicSub) / DiasDelPeriodo * (DiasPendientes)
                Else
                    ' The earlier subsidy subtracted here is the worker's SUBS_anterior, while
                    ' "IMP1" and "CRED" subtract the monthly accumulations in mANUALES.
                    .Item("SUBS").Total = ((AGImpuestoPicSub / DiasDelPeriodo) * (DiasPendientes + INPU)) - mTRABAJADOR.SUBS_anterior
                    .Item("SUBN").Total = ((BASEGRAVABLE - LimInf114) * Factor113 * Factor114 + CuotaFij114 - AGImpuestoPicSub) / DiasDelPeriodo * (DiasPendientes + INPU)
                End If


                'DEL IMPUESTO BRUTO SE CALCULA SUBSIDIO PARA EMPLEO
                CuotaFij115 = Tabla115.CuotaFija

                If mPERIODO.IsMesInicio Then
                    ' "CRED" is the 115 fixed fee scaled to the days paid. Later periods subtract
                    ' the monthly "CRED" accumulation.
                    .Item("CRED").Total = ((CuotaFij115 / DiasDelPeriodo) * (DiasPendientes))
                Else
                    .Item("CRED").Total = ((CuotaFij115 / DiasDelPeriodo) * (DiasPendientes + INPU)) - mANUALES.Item("CRED").AcumuladoMensual
                End If


                'CONTRASTE DEL IMPUESTO BRUTO CON LOS DIFERENTES SUBSIDIOS
                Impu2 = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' A positive net goes to "51". Zero or negative sets "51" to 0 and puts the value,
                ' possibly 0, in "51A". This differs from d_51_ISPT_SegunTabla, which leaves both
                ' unchanged on an exact zero.
                If Impu2 > 0 Then
                    .Item("51").Total = Impu2
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = Impu2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "51B ********************************************************** Calculo Reglamento 86"

    ''' <summary>
    ''' Extra tax "51B" on year-end bonus "30" and vacation premium "21" when their Reglamento is
    ''' 86. Each taxable part is spread over a 30-day month, and the extra tax it adds is turned
    ''' into a rate. In special non-payroll periods the regular tax concepts are also cleared.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim CONC51D As CLS_CONCEPTO
        Dim TRA As CLS_TRABAJADOR
        Dim PER As CLS_PERIODO

        Dim DiasMes As Integer
        Dim SueldoAnualFinAgR86 As Double, Decreccion As Double, Porcentaje As Double,
            MomentoAguinaldoR86 As Double, MomentoPrimaR86 As Double,
            AConsiderarAAguinaldo As Double, AConsiderarCompleto As Double,
            AConsiderarPrima As Double, AConsiderarCompletoPrima As Double

        Dim ImpuestoAguinaldoR86 As Double, ImpuestoPrimaR86 As Double

        Dim ISPTSueldo As New CLS_IMPUESTOS
        Dim ISPTAgR86 As New CLS_IMPUESTOS
        Dim ISPTPrR86 As New CLS_IMPUESTOS
        Try
            CONC51D = mCONCEPTOS.Item("51B")
            TRA = mTRABAJADOR
            PER = mPERIODO

            With mCONCEPTOS

                ' A captured "51B" takes the first non-zero Cap, or 0, and skips the whole
                ' calculation.
                If CONC51D.Capturado = True Then
                    If CONC51D.Cap1 <> 0 Then
                        CONC51D.Total = CONC51D.Cap1
                    ElseIf CONC51D.Cap2 <> 0 Then
                        CONC51D.Total = CONC51D.Cap2
                    ElseIf CONC51D.Cap3 <> 0 Then
                        CONC51D.Total = CONC51D.Cap3
                    Else
                        CONC51D.Total = 0
                    End If
                Else
                    ' This always uses a fixed 30-day month here, unlike d_51x_REGLAMENTO_86_PTU_
                    ' and d_51C_REGLAMENTO_79_, which use the real month length.
                    DiasMes = 30
                    SueldoAnualFinAgR86 = TRA.SueldoDiario * DiasMes
                    'CALCULO DEL ISPT DEL SUELDO SOLO
                    ISPTSueldo.CalculoReglamento113_(SueldoAnualFinAgR86)
                    'COMPARAR CALCULOS ISPT CON AGUINALDO. SIEMPRE Y CUANDO ESTE UTILIZANDO EL REGLAMENTO 86
                    If .Item("30").Reglamento = 86 Then

                        If mCONCEPTOS.Item("51B").Capturado = True Then

                            ImpuestoAguinaldoR86 = mCONCEPTOS.Item("51B").Cap1

                        ElseIf mCONCEPTOS.Item("51D").Capturado = True Then

                            ' A captured "51D" supplies the bonus tax through its Cap1 instead of
                            ' the calculation below.
                            ImpuestoAguinaldoR86 = mCONCEPTOS.Item("51D").Cap1

                        Else

                            'QUITAR EXENTO
                            MomentoAguinaldoR86 = .Item("30").Total - .Item("EX30").Total
                            'CALCULAR DE LO ANTERIOR EL MONTO A CONSIDERAR A NIVEL MENSUAL
                            AConsiderarAAguinaldo = MomentoAguinaldoR86 / 365 * DiasMes
                            ' For example, a bonus of 7300 taxable gives 7300 / 365 * 30 = 600 on
                            ' top of 9000. If the tax rises by 66, the rate is 0.11 and the tax is
                            ' 7300 * 0.11 = 803.
                            AConsiderarCompleto = SueldoAnualFinAgR86 + AConsiderarAAguinaldo
                            'CALCULAR EL ISPT AL MONTO CON AGUI
                            ISPTAgR86.CalculoReglamento113_(AConsiderarCompleto)
                            'CALCULO DEL AGUINALDO DEL PERIODO ACTUAL
                            Decreccion = ISPTAgR86.ISPT - ISPTSueldo.ISPT
                            'CALCULAR LOS FACTORES
                            If AConsiderarAAguinaldo <> 0 Then
                                Porcentaje = Decreccion / AConsiderarAAguinaldo
                                ImpuestoAguinaldoR86 = MomentoAguinaldoR86 * Porcentaje
                            Else
                                ImpuestoAguinaldoR86 = 0
                            End If
                        End If
                    Else
                        ImpuestoAguinaldoR86 = 0
                    End If


                    'COMPARAR CON PRIMA DE VACACONES
                    If .Item("21").Reglamento = 86 Then

                        'QUITAR EXENTO
                        MomentoPrimaR86 = .Item("21").Total - .Item("EX21").Total

                        'CALCULAR DE LO ANTERIOR EL MONTO A CONSIDERAR A NIVEL MENSUAL
                        AConsiderarPrima = MomentoPrimaR86 / 365 * DiasMes
                        AConsiderarCompletoPrima = SueldoAnualFinAgR86 + AConsiderarPrima
                        'CALCULAR EL ISPT AL MONTO CON PRIMA
                        ISPTPrR86.CalculoReglamento113_(AConsiderarCompletoPrima)
                        ' The same steps run for the vacation premium, with its exempt "EX21"
                        ' removed first. A zero monthly share gives 0 tax.
                        Decreccion = ISPTPrR86.ISPT - ISPTSueldo.ISPT
                        'CALCULAR LOS FACTORES
                        If AConsiderarPrima <> 0 Then
                            Porcentaje = Decreccion / AConsiderarPrima
                            ImpuestoPrimaR86 = MomentoPrimaR86 * Porcentaje
                        Else
                            ImpuestoPrimaR86 = 0
                        End If
                    Else
                        ImpuestoPrimaR86 = 0
                    End If

                    ' "51B" holds both parts, and either part is 0 when its concept is not under
                    ' Reglamento 86.
                    .Item("51B").Total = ImpuestoAguinaldoR86 + ImpuestoPrimaR86

                End If
            End With
            'SI ES PERIODO ESPECIAL PERO DE PAGO, PONER TODO EN CERO.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                ' In a period flagged IsEspecial but not IsEspecial2, "51", "51A", "IMP1" and
                ' "CRED" are zeroed, including captured values, so only "51B" remains.
                mCONCEPTOS.Item("51A").Total = 0
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51C ********************************************************** Calculo Reglamento 79"

    ''' <summary>
    ''' Tax "51C" on PGR3 at the average rate that a month of the worker's salary pays. For example,
    ''' SueldoDiario 300 over 30 days is 9000, tax of 900 gives 10%, and PGR3 of 2000 gives 200.
    ''' </summary>
    Public Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim momentoA As Double
        Dim PorcenA As Double = 0, SpromedioMensual As Double
        Dim ISPT As New CLS_IMPUESTOS
        Dim Impuesto As Double
        Dim DiasMes As Integer
        Try
            With mconceptos
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'cuando el sueldo diario es mayor que 0

                If mTRABAJADOR.SueldoDiario > 0 Then
                    ' With SueldoDiario at zero or below, nothing is computed and "51C" keeps its
                    ' previous Total.
                    SpromedioMensual = mTRABAJADOR.SueldoDiario * DiasMes
                    'CALCULO DEL SUELDO CON ISPT
                    ISPT.CalculoReglamento113_(SpromedioMensual)
                    PorcenA = ISPT.ISPT / SpromedioMensual
                    ' PGR3 must already be rebuilt by c_PGR1_PERCEPCION_GRAVADA_, which
                    ' ProcesarCalculoNomina runs before this.
                    momentoA = mconceptos.Item("PGR3").Total
                    Impuesto = momentoA * PorcenA
                    .Item("51C").Total = Impuesto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51D ********************************************************** AJUSTE ANUAL DE ISPT"

    ''' <summary>
    ''' Annual tax adjustment "51D" comes only from capture. When not captured, its Total is
    ''' untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim Conc As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If Conc.Capturado = True Then
                ' With Cap3 zero, Cap1 is the adjustment. Any non-zero Cap3 sets the Total to 0.01
                ' instead.
                If Conc.Cap3 = 0 Then
                    Conc.Total = Conc.Cap1
                Else
                    Conc.Total = 0.01
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region


#Region "52 ********************************************************** IMSS"
    ''' <summary>
    ''' Worker social-security deduction "52". It reads the newest percentage row in dbPORCIMSS and
    ''' prices several parts on SueldoIntegrado against multiples of UMA_Diario over the paid days.
    ''' Workers at or below SalarioMinimoDf pay 0.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim DIASPRO As CLS_CONCEPTO
        Dim SDIfinal As Double, UMA02 As Double, limSup As Double
        Dim Aux As Double, DiasTotales As Integer
        Dim PrimeraC As Double, SubsidioC As Double, ExcedentesC As Double
        Dim AuxiliarC As Integer
        Dim DiasVoTar As Integer, DiasIncapacidad As Integer
        Dim PrestacionesGravadas As Double

        'Integracion
        Dim IntDiaria As Double, FondoRetiro As Double, Cesantia As Double, RiesgoTrabajo As Double
        Dim PrestacionesV As Double, PrestacionesG As Integer

        Dim rows() As DataRow, row As DataRow 'tabla general

        Try
            DIASPRO = mCONCEPTOS.Item("52")

            'Calculo_ImssTRABAJADOR_ACTAS
            If DIASPRO.Capturado = True Then
                If DIASPRO.Cap1 <> 0 Then
                    DIASPRO.Total = DIASPRO.Cap1
                ElseIf DIASPRO.Cap2 <> 0 Then
                    DIASPRO.Total = DIASPRO.Cap2
                ElseIf DIASPRO.Cap3 <> 0 Then
                    DIASPRO.Total = DIASPRO.Cap3
                Else
                    DIASPRO.Total = 0
                End If
            Else
                ' Both values are set to UMA_Diario, and the caps below are multiples of UMA02.
                UMA02 = gPARAMS02.UMA_Diario
                limSup = gPARAMS02.UMA_Diario
                ' At or below SalarioMinimoDf the deduction is 0 and the whole table lookup is
                ' skipped.
                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DIASPRO.Total = 0
                Else
                    'FACTOR DE INTEGRACION PARA APORTACIONES DE IMSS E INFONAVIT
                    Aux = (mCONCEPTOS.Item("DIAS").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    PrestacionesGravadas = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + _
                                    mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados

                    '1.06.46
                    SDIfinal = mTRABAJADOR.SueldoIntegrado
                    'PORCENTAJES DE PRESTACIONES IMSS
                    rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    ' Only the newest row dated up to now is used. With no row, every percentage
                    ' stays 0 and the deduction comes out 0.
                    If rows.Length > 0 Then
                        row = rows(0)
                        ' Each variable is loaded from its column as written, with DBNull read as
                        ' 0. PrestacionesG and AuxiliarC are Integer, so their columns become
                        ' whole numbers.
                        Cesantia = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                        IntDiaria = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                        FondoRetiro = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                        RiesgoTrabajo = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                        PrestacionesV = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                        PrestacionesG = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                        AuxiliarC = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                    End If

                    ' Paid days are DVIG, DPEND, DIAS and DPXP added together and stored as an
                    ' Integer.
                    DiasTotales = mCONCEPTOS.Item("DVIG").Total + _
                                  mCONCEPTOS.Item("DPEND").Total + _
                                  mCONCEPTOS.Item("DIAS").Total + _
                                  mCONCEPTOS.Item("DPXP").Total

                    DiasVoTar = mCONCEPTOS.Item("DAUS").Total
                    DiasIncapacidad = mCONCEPTOS.Item("DINCAP").Total

                    ' This part applies only to the integrated rate above three times UMA02, and
                    ' absence days count too. For example, (600 - 300) * 1.1% * 15 days gives
                    ' 49.5. A negative result becomes 0.
                    PrimeraC = (SDIfinal - (UMA02 * 3)) * (Cesantia / 100) * (DiasTotales + DiasVoTar)
                    If PrimeraC < 0 Then PrimeraC = 0

                    ' The two variables first held percentages from the row and are now
                    ' overwritten with amounts over paid plus absence days.
                    IntDiaria = SDIfinal * (IntDiaria / 100) * (DiasTotales + DiasVoTar)
                    FondoRetiro = SDIfinal * (FondoRetiro / 100) * (DiasTotales + DiasVoTar)

                    ' The base is capped at PrestacionesG times UMA02. Below that cap the worker's
                    ' own SueldoIntegrado is used, counting paid days only.
                    If mTRABAJADOR.SueldoIntegrado >= (PrestacionesG * UMA02) Then
                        SubsidioC = UMA02 * PrestacionesG * (PrestacionesV / 100) * (DiasTotales)
                    Else
                        SubsidioC = mTRABAJADOR.SueldoIntegrado * (PrestacionesV / 100) * (DiasTotales)
                    End If
                    ' The same cap pattern applies with AuxiliarC times UMA02 and the rate read
                    ' into RiesgoTrabajo.
                    If mTRABAJADOR.SueldoIntegrado >= (AuxiliarC * UMA02) Then
                        ExcedentesC = UMA02 * AuxiliarC * (RiesgoTrabajo / 100) * (DiasTotales)
                    Else
                        ExcedentesC = mTRABAJADOR.SueldoIntegrado * (RiesgoTrabajo / 100) * (DiasTotales)
                    End If

                    If PrimeraC < 0 Then PrimeraC = 0

                    ' The deduction is the sum of these five parts.
                    DIASPRO.Total = PrimeraC + IntDiaria + FondoRetiro + ExcedentesC + SubsidioC

                    ' Computing "52" clears "52A".
                    mCONCEPTOS.Item("52A").Total = 0
                End If

            End If
            DIASPRO.Exento = 0
            ' The social-security deduction has no exempt or taxable split.
            DIASPRO.Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "53 ********************************************************** VALES_DE_DESPENSHA"
    ''' <summary>
    ''' Concept "53": captured values, or a copy of the voucher total "45" when not captured.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim VD As CLS_CONCEPTO
        Try
            VD = mCONCEPTOS.Item("53")

            If VD.Capturado = True Then
                If VD.Cap1 <> 0 Then
                    VD.Total = VD.Cap1
                ElseIf VD.Cap2 <> 0 Then
                    VD.Total = VD.Cap2
                ElseIf VD.Cap3 <> 0 Then
                    VD.Total = VD.Cap3
                Else
                    VD.Total = 0
                End If
            Else
                VD.Total = mCONCEPTOS.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "54 ********************************************************** FONDO_DE_AHORRO"
    ''' <summary>
    ''' Savings contribution "54": captured values, or the same amount as "42". The concept's Saldo
    ''' is also set from the balance record in mSALDOS.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim Fondo As CLS_CONCEPTO
        Try
            Fondo = mCONCEPTOS.Item("54")

            If Fondo.Capturado = True Then
                If Fondo.Cap1 <> 0 Then
                    Fondo.Total = Fondo.Cap1
                ElseIf Fondo.Cap2 <> 0 Then
                    Fondo.Total = Fondo.Cap2
                ElseIf Fondo.Cap3 <> 0 Then
                    Fondo.Total = Fondo.Cap3
                Else
                    Fondo.Total = 0
                End If
            Else
                ' The deduction equals the company contribution computed by p_42_FONDO_AHORRO_.
                Fondo.Total = mCONCEPTOS.Item("42").Total
                ' With a balance record, a positive balance is copied and zero or negative becomes
                ' 0. Without one, the Saldo starts at this period's Total.
                If mSALDOS("54") IsNot Nothing Then
                    If mSALDOS("54").Saldo > 0 Then
                        'SI LO COBRA LO PONE EN CERO
                        Fondo.Saldo = mSALDOS("54").Saldo
                    Else
                        Fondo.Saldo = 0
                    End If
                Else
                    Fondo.Saldo = Fondo.Total
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "54A" follows the same rules as "54" with its own balance record, and it also takes
    ''' the "42" total.
    ''' </summary>
    Public Function d_54A_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim Fondo As CLS_CONCEPTO
        Try
            Fondo = mCONCEPTOS.Item("54A")

            If Fondo.Capturado = True Then
                If Fondo.Cap1 <> 0 Then
                    Fondo.Total = Fondo.Cap1
                ElseIf Fondo.Cap2 <> 0 Then
                    Fondo.Total = Fondo.Cap2
                ElseIf Fondo.Cap3 <> 0 Then
                    Fondo.Total = Fondo.Cap3
                Else
                    Fondo.Total = 0
                End If
            Else
                Fondo.Total = mCONCEPTOS.Item("42").Total
                If mSALDOS("54A") IsNot Nothing Then
                    If mSALDOS("54A").Saldo > 0 Then
                        'SI LO COBRA LO PONE EN CERO
                        Fondo.Saldo = mSALDOS("54A").Saldo
                    Else
                        Fondo.Saldo = 0
                    End If
                Else
                    Fondo.Saldo = Fondo.Total
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54A_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "55 ********************************************************** PENSION_ALIMENTICIA"
    ''' <summary>
    ''' Alimony "55": the worker's ValorPension fraction of the listed earnings minus the listed
    ''' deductions, clamped at 0. It runs after the other deductions in ProcesarCalculoNomina so
    ''' their totals are current.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ConceptosMasMenosDeducciones As Double
        Dim PENSION As CLS_CONCEPTO
        Try
            PENSION = mCONCEPTOS.Item("55")

            If PENSION.Capturado = True Then
                If PENSION.Cap1 <> 0 Then
                    PENSION.Total = PENSION.Cap1
                ElseIf PENSION.Cap2 <> 0 Then
                    PENSION.Total = PENSION.Cap2
                ElseIf PENSION.Cap3 <> 0 Then
                    PENSION.Total = PENSION.Cap3
                Else
                    PENSION.Total = 0
                End If
            Else
                ConceptosMasMenosDeducciones = mCONCEPTOS.Item("01").Total
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("10").Total 'Horas Extra
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("13").Total 'Gratificaciones
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("14").Total 'Retroactivo
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("17").Total 'Festivo
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("19").Total 'dominical
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("20").Total 'vacaciones
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("21").Total 'prima vacacioal
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("22").Total 'Premio Eficiencia
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("23").Total 'Premio cumplimiento
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("24").Total 'Premio exito
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("25").Total 'Beneficio 2009
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("40").Total 'Premio Pun
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("41").Total 'Premio Asis
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + mCONCEPTOS.Item("42").Total 'Fondo Ahor Emp
                ' A negative "51A" is added as a positive amount, so a net tax credit raises the
                ' base.
                ConceptosMasMenosDeducciones = ConceptosMasMenosDeducciones + Math.Abs(mCONCEPTOS.Item("51A").Total)

                ' Deductions subtracted are "51", "52", "54", "54A", "56", "58" and "65".
                Dim TotalDeducciones As Double = mCONCEPTOS.Item("51").Total 'RETENCIONES
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("52").Total
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("54").Total
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("54A").Total
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("56").Total
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("58").Total
                TotalDeducciones = TotalDeducciones + mCONCEPTOS.Item("65").Total


                ' For example, earnings of 6000 less deductions of 1000 with ValorPension 0.2 give
                ' 1000. If the deductions are larger than the earnings, the result is 0.
                PENSION.Total = (ConceptosMasMenosDeducciones - TotalDeducciones) * mTRABAJADOR.ValorPension
                PENSION.Total = IIf(PENSION.Total > 0, PENSION.Total, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "56 ********************************************************** Crédito_INFONAVIT"
    ''' <summary>
    ''' Housing-credit deduction "56", computed by the worker's TipoCredito. On a period flagged
    ''' IsBimestreFin, PolizaSeguroInfonavit is added to any positive amount, captured or not.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SDI As Double
        Dim InfonavitTA As CLS_CONCEPTO
        Dim Uma As Double

        Try
            InfonavitTA = mCONCEPTOS.Item("56")

            If InfonavitTA.Capturado = True Then
                If InfonavitTA.Cap1 <> 0 Then
                    InfonavitTA.Total = InfonavitTA.Cap1
                ElseIf InfonavitTA.Cap2 <> 0 Then
                    InfonavitTA.Total = InfonavitTA.Cap2
                ElseIf InfonavitTA.Cap3 <> 0 Then
                    InfonavitTA.Total = InfonavitTA.Cap3
                Else
                    InfonavitTA.Total = 0
                End If
            Else
                ' SDI here holds the DVIG day count, not a rate.
                SDI = mCONCEPTOS.Item("DVIG").Total
                'obtenir porcentaje segun el tipo de descuento
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' Types 1 and 4 take ValorCredito as a percentage of SueldoIntegrado over DVIG
                    ' days. For example, 20% of 500 * 15 gives 1500.
                    InfonavitTA.Total = ((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mCONCEPTOS.Item("DVIG").Total)) / 100)
                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    ' Type 2 spreads a fixed ValorCredito over 30 days. For example, 3000 / (30 /
                    ' 15) gives 1500.
                    InfonavitTA.Total = (mTRABAJADOR.ValorCredito / (30 / SDI))
                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'SALARIOS MINIMOS
                    ' Type 3 uses UMA_Diario when Aplica_Uma is exactly "SI", otherwise
                    ' SalarioMinimoDf, times ValorCredito per 30.4166 days times DVIG. Any other
                    ' type leaves the Total unchanged.
                    Uma = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    InfonavitTA.Total = Uma * mTRABAJADOR.ValorCredito / 30.4166 * SDI
                End If

            End If
            If mPERIODO.IsBimestreFin Then
                If InfonavitTA.Total > 0 Then
                    InfonavitTA.Total += gPARAMS02.PolizaSeguroInfonavit
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "58 ********************************************************** CUOTA_SINDICAL"
    ''' <summary>
    ''' Union dues "58": captured values, or the fixed CuotaSindicalMonto for worker types listed in
    ''' SINDICALIZADOS.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CuoSin As CLS_CONCEPTO

        Try
            CuoSin = mCONCEPTOS.Item("58")

            If CuoSin.Capturado = True Then
                If CuoSin.Cap1 <> 0 Then
                    CuoSin.Total = CuoSin.Cap1
                ElseIf CuoSin.Cap2 <> 0 Then
                    CuoSin.Total = CuoSin.Cap2
                ElseIf CuoSin.Cap3 <> 0 Then
                    CuoSin.Total = CuoSin.Cap3
                Else
                    CuoSin.Total = 0
                End If
            Else
                'Modificar la fórmula del concepto {58}  "CUOTA SINDICAL", para que mediante el tipo de trabajador, identifique si es sindicalizado o no, para permitir 
                'que calcule o no el descuento automáticamente (NC08223).
                If InStr(gPARAMS02.SINDICALIZADOS, mTRABAJADOR.TipoTrabajador.Trim) Then
                    ' InStr matches any substring, so a type "C" matches a list containing "CA".
                    ' An empty trimmed type also gives a non-zero position. Unlisted types keep
                    ' their previous Total.
                    CuoSin.Total = gPARAMS02.CuotaSindicalMonto
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "59 ********************************************************** CUOTA_SINDICAL"
    ''' <summary>
    ''' Concept "59" comes only from capture, as the first non-zero Cap or 0. When not captured it
    ''' is left untouched.
    ''' </summary>
    Public Function d_59_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CuoSin As CLS_CONCEPTO

        Try
            CuoSin = mCONCEPTOS.Item("59")

            If CuoSin.Capturado = True Then
                If CuoSin.Cap1 <> 0 Then
                    CuoSin.Total = CuoSin.Cap1
                ElseIf CuoSin.Cap2 <> 0 Then
                    CuoSin.Total = CuoSin.Cap2
                ElseIf CuoSin.Cap3 <> 0 Then
                    CuoSin.Total = CuoSin.Cap3
                Else
                    CuoSin.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "61 ********************************************************** Anticipo_de_sueldo"
    ''' <summary>
    ''' Salary advance "61" comes only from capture. Cap1 counts days at SueldoDiario, so 2 days at
    ''' 300 gives 600, and Cap2 or Cap3 are amounts.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim AnticipoS As CLS_CONCEPTO

        Try
            AnticipoS = mCONCEPTOS.Item("61")

            If AnticipoS.Capturado = True Then
                If AnticipoS.Cap1 <> 0 Then
                    AnticipoS.Total = AnticipoS.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf AnticipoS.Cap2 <> 0 Then
                    AnticipoS.Total = AnticipoS.Cap2
                ElseIf AnticipoS.Cap3 <> 0 Then
                    AnticipoS.Total = AnticipoS.Cap3
                Else
                    AnticipoS.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "65 ********************************************************** OTRAS_DEDUCCIONES"
    ''' <summary>
    ''' Other deductions "65" come only from capture, as the first non-zero Cap or 0.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim OtrasD As CLS_CONCEPTO

        Try
            OtrasD = mCONCEPTOS.Item("65")

            If OtrasD.Capturado = True Then
                If OtrasD.Cap1 <> 0 Then
                    OtrasD.Total = OtrasD.Cap1
                ElseIf OtrasD.Cap2 <> 0 Then
                    OtrasD.Total = OtrasD.Cap2
                ElseIf OtrasD.Cap3 <> 0 Then
                    OtrasD.Total = OtrasD.Cap3
                Else
                    OtrasD.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "65A ********************************************************** ANTICIPO_DE_SUELDO"

    ''' <summary>
    ''' Advance "65A" comes only from capture, as the first non-zero Cap or 0.
    ''' </summary>
    Public Function d_65A_ANTICIPO_DE_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim AdeSu As CLS_CONCEPTO

        Try
            AdeSu = mCONCEPTOS.Item("65A")

            If AdeSu.Capturado = True Then
                If AdeSu.Cap1 <> 0 Then
                    AdeSu.Total = AdeSu.Cap1
                ElseIf AdeSu.Cap2 <> 0 Then
                    AdeSu.Total = AdeSu.Cap2
                ElseIf AdeSu.Cap3 <> 0 Then
                    AdeSu.Total = AdeSu.Cap3
                Else
                    AdeSu.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_ANTICIPO_DE_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "65B ********************************************************** LLEGADAS_TARDE"

    ''' <summary>
    ''' Late-arrival deduction "65B". A captured Cap1 counts days at the ("01" + "40" + "41") / DVIG
    ''' rate, so 1 day at 340 gives 340. Cap2 and Cap3 are amounts.
    ''' </summary>
    Public Function d_65B_LLEGADAS_TARDE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim LLT As CLS_CONCEPTO, sueldoDiario As Double

        Try
            LLT = mCONCEPTOS.Item("65B")

            If LLT.Capturado = True Then
                If LLT.Cap1 <> 0 Then
                    sueldoDiario = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                    LLT.Total = LLT.Cap1 * sueldoDiario
                ElseIf LLT.Cap2 <> 0 Then
                    LLT.Total = LLT.Cap2
                ElseIf LLT.Cap3 <> 0 Then
                    LLT.Total = LLT.Cap3
                Else
                    LLT.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65B_LLEGADAS_TARDE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "65C ********************************************************** AYUDA_FUNERAL_O_EDUCACIONAL"
    ''' <summary>
    ''' Concept "65C" is set to 0 whenever it is not captured, unlike the other capture-only
    ''' deductions, which keep their Total.
    ''' </summary>
    Public Function d_65C_AYUDA_FUNERAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim LLT As CLS_CONCEPTO

        Try
            LLT = mCONCEPTOS.Item("65C")

            If LLT.Capturado = True Then
                If LLT.Cap1 <> 0 Then
                    LLT.Total = LLT.Cap1
                ElseIf LLT.Cap2 <> 0 Then
                    LLT.Total = LLT.Cap2
                ElseIf LLT.Cap3 <> 0 Then
                    LLT.Total = LLT.Cap3
                Else
                    LLT.Total = 0
                End If
            Else
                LLT.Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_65C_AYUDA_FUNERAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "65D ********************************************************** LLEGADAS_TARDE2"
    ''' <summary>
    ''' Concept "65D" uses the same day-rate rule as "65B" for Cap1.
    ''' </summary>
    Public Function d_65D_LLEGADA_TARDE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim LLT As CLS_CONCEPTO, SDI As Double

        Try
            LLT = mCONCEPTOS.Item("65D")

            If LLT.Capturado = True Then
                If LLT.Cap1 <> 0 Then
                    SDI = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total) / mCONCEPTOS.Item("DVIG").Total
                    LLT.Total = SDI * LLT.Cap1
                ElseIf LLT.Cap2 <> 0 Then
                    LLT.Total = LLT.Cap2
                ElseIf LLT.Cap3 <> 0 Then
                    LLT.Total = LLT.Cap3
                Else
                    LLT.Total = 0
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_65D_LLEGADA_TARDE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "66 ********************************************************** DESCUENTO_POR_HORAS"

    ''' <summary>
    ''' Hours deduction "66". Captured Cap1 hours are priced at SueldoDiario / 8 plus 20%. For
    ''' example, 4 hours at 300 give 150 + 30 = 180.
    ''' </summary>
    Public Function d_66_DESCUENTO_HORAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim HRS As CLS_CONCEPTO

        Try
            HRS = mCONCEPTOS.Item("66")

            If HRS.Capturado = True Then
                If HRS.Cap1 <> 0 Then
                    HRS.Total = HRS.Cap1 * (mTRABAJADOR.SueldoDiario / 8)
                    HRS.Total += (HRS.Total * 0.2)
                ElseIf HRS.Cap2 <> 0 Then
                    HRS.Total = HRS.Cap2
                ElseIf HRS.Cap3 <> 0 Then
                    HRS.Total = HRS.Cap3
                Else
                    HRS.Total = 0
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_DESCUENTO_HORAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "69 ********************************************************** CONSUMO_RESTAURANT"
    ''' <summary>
    ''' Restaurant charges "69" come only from capture, as the first non-zero Cap or 0.
    ''' </summary>
    Public Function d_69_CONSUMO_RESTAURANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CR As CLS_CONCEPTO

        Try
            CR = mCONCEPTOS.Item("69")

            If CR.Capturado = True Then
                If CR.Cap1 <> 0 Then
                    CR.Total = CR.Cap1
                ElseIf CR.Cap2 <> 0 Then
                    CR.Total = CR.Cap2
                ElseIf CR.Cap3 <> 0 Then
                    CR.Total = CR.Cap3
                Else
                    CR.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_CONSUMO_RESTAURANT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "70 ********************************************************** DESCUENTO_DESPENSA"

    ''' <summary>
    ''' Concept "70": captured values, or a Total of 1 when the voucher concept "45" is positive.
    ''' Otherwise the Total is unchanged.
    ''' </summary>
    Public Function d_70_DESCUENTO_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim DD As CLS_CONCEPTO

        Try
            DD = mCONCEPTOS.Item("70")

            If DD.Capturado = True Then
                If DD.Cap1 <> 0 Then
                    DD.Total = DD.Cap1
                ElseIf DD.Cap2 <> 0 Then
                    DD.Total = DD.Cap2
                ElseIf DD.Cap3 <> 0 Then
                    DD.Total = DD.Cap3
                Else
                    DD.Total = 0
                End If
            Else
                If mCONCEPTOS.Item("45").Total > 0 Then DD.Total = 1
            End If

        Catch ex As Exception
            MessageBox.Show("d_70_DESCUENTO_DESPENSA_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "79 ********************************************************** TINTORERIA"
    ''' <summary>
    ''' Dry-cleaning charges "79" come only from capture, as the first non-zero Cap or 0.
    ''' </summary>
    Public Function d_79_TINTORERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TIN As CLS_CONCEPTO

        Try
            TIN = mCONCEPTOS.Item("79")

            If TIN.Capturado = True Then
                If TIN.Cap1 <> 0 Then
                    TIN.Total = TIN.Cap1
                ElseIf TIN.Cap2 <> 0 Then
                    TIN.Total = TIN.Cap2
                ElseIf TIN.Cap3 <> 0 Then
                    TIN.Total = TIN.Cap3
                Else
                    TIN.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_79_TINTORERIA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AJUS       ********************************************************** Ajustes_deducciones"

    ''' <summary>
    ''' Rounds net pay down to a whole number and keeps the cents in "AJUS". The worker's
    ''' AJUSTE_anterior is added first, so cents left from an earlier period are paid once they add
    ''' up to a whole unit.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CHE As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate cuts toward zero. For example, 4523.75 + 0.40 = 4524.15 gives
                ' 4524, and "AJUS" becomes 0.15.
                CHE = Decimal.Truncate(CONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                CONCEPTOS.Item("AJUS").Total = CONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - CHE
                CONCEPTOS.Item("TOTA").Total = CHE
                ' DEDU is added to here, but c_DEDU_DEDUCCIONES_ rebuilds DEDU from scratch
                ' afterwards. From then on "AJUS" counts only if it qualifies in that loop.
                CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("AJUS").Total
            Else
                ' Card and cheque workers are rounded on "CHEQ" instead of "TOTA". CHE is an
                ' Integer, so a net amount beyond its range throws into the catch.
                CHE = Decimal.Truncate(CONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                CONCEPTOS.Item("AJUS").Total = CONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - CHE
                CONCEPTOS.Item("CHEQ").Total = CHE
                CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("AJUS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "49 ********************************************************** PREVISION_SOCIAL"
    ''' <summary>
    ''' Social welfare "49". It sums the concepts listed in ConceptosPrevisionSocial, caps the
    ''' exempt part at the GetSalarioMinimo_ value times the days, and posts the exempt part to
    ''' "EXEN" and the rest to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim con As Object
        Dim DIAS As Integer
        Dim PCO As Double
        Dim SUELDOMINIMO As Double
        Dim EXENTOS As Double
        Dim PS As CLS_CONCEPTO
        Try
            CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    '////////////OBTENCIÓN DE LOS DIAS
                    DIAS = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DIAS").Total + CONCEPTOS.Item("DPEND").Total

                    '////////////OBTENCIÓN DEL TOPE
                    SUELDOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap is the GetSalarioMinimo_ value times DVIG, DIAS and DPEND, then
                    ' truncated. For example, 200 * 15 gives 3000.
                    PCO = SUELDOMINIMO * DIAS

                    PCO = Decimal.Truncate(PCO)

                    'AGREGAR A PREVISION SOCIAL(49) EL IMPORTE DE LOS CONCEPTOS SELECCIONADOS EN EL PARAMS
                    For Each con In gPARAMS02.ConceptosPrevisionSocial
                        ' "49" is added to with +=, so it must start the run at zero or earlier
                        ' amounts are counted again.
                        PS = CONCEPTOS.Item("49")
                        PS.Total += CONCEPTOS.Item(con).Total
                    Next

                    '////////////////CALCULO DE EXENTOS Y GRAVADOS
                    EXENTOS = IIf(CONCEPTOS.Item("49").Total <= PCO, CONCEPTOS.Item("49").Total, PCO)
                    ' For example, a total of 3500 against a cap of 3000 gives 3000 to "EX49" and
                    ' "EXEN" and 500 to PGR1.
                    CONCEPTOS.Item("EX49").Total = EXENTOS
                    PS = CONCEPTOS.Item("EXEN")
                    PS.Total += CONCEPTOS.Item("EX49").Total
                    PS = CONCEPTOS.Item("PGR1")
                    PS.Total += CONCEPTOS.Item("49").Total - CONCEPTOS.Item("EX49").Total

                    CONCEPTOS.Item("49").Exento = EXENTOS
                    CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Dias_vacaciones"
    ''' <summary>
    ''' Fills "DIAS" from a captured non-zero Cap1, or from the worker's DiasVacaciones when
    ''' positive. Otherwise "DIAS" keeps its value. It runs first because c_DVIG_DIAS_TRABAJADOR_
    ''' subtracts it.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DVIG As Integer = 0
        Dim DIAS As Integer
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
        Try


            If CONCEPTOS.Item("DIAS").Capturado = True Then
                If CONCEPTOS.Item("DIAS").Cap1 <> 0 Then
                    CONCEPTOS.Item("DIAS").Total = CONCEPTOS.Item("DIAS").Cap1

                End If
            Else
                DIAS = TRA.DiasVacaciones
                If DIAS > 0 Then CONCEPTOS.Item("DIAS").Total = DIAS

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias_permisos_de_paternidad"
    ''' <summary>
    ''' Counts paternity-leave days as the absence rows of type 'PP' for this worker inside the
    ''' period window, and stores the count in both Cap1 and Total of "DPXP". It is Overridable.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim FINPEr, INIPER As Date
        Dim rows() As DataRow
        Dim AUX01 As String
        Dim TOTAL As Integer
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
        Try

            TOTAL = 0
            ' A captured "DPXP" takes Cap1 as the day count and skips the lookup.
            If CONCEPTOS.Item("DPXP").Capturado = True Then
                CONCEPTOS.Item("DPXP").Total = CONCEPTOS.Item("DPXP").Cap1
            Else
                ' A TipoCorteAusentismo of "A" counts over the cutoff dates, and any other value
                ' over the period dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    INIPER = PERIODO.FechaCorteInicial
                    FINPEr = PERIODO.FechaCorteFinal
                Else
                    INIPER = PERIODO.FechaInicial
                    FINPEr = PERIODO.FechaFinal
                End If


                ' If the worker's last movement falls inside the window, counting starts from that
                ' date instead.
                If TRA.FechaUltimoMov >= INIPER And TRA.FechaUltimoMov <= FINPEr Then
                    INIPER = TRA.FechaUltimoMov
                End If

                ' The filter compares fha194 with day/month/year text and matches the worker by
                ' trimmed Clave.
                AUX01 = "(cve146='" & TRA.Clave.Trim & "') and " & _
                        "(fha194>='" & Format(INIPER, "dd/MM/yyyy") & "' and fha194<='" & Format(FINPEr, "dd/MM/yyyy") & "') and (tipo ='PP')"
                rows = gdtAUSENTISMOSc.Select(AUX01)
                ' Each matching row counts as one day, so duplicate rows for the same date are
                ' counted twice.
                TOTAL = rows.Length
                CONCEPTOS.Item("DPXP").Cap1 = TOTAL
                CONCEPTOS.Item("DPXP").Total = TOTAL
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias vigente del trabajador"
    ''' <summary>
    ''' Sets the paid-day count "DVIG": worked days minus vacation and paternity days, floored at 0.
    ''' Certain worker types in month-end periods get a fixed 15 days when PagoConfianza is on.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DVIG As Integer = 0
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
        Try

            ' A non-zero Cap1 or a captured flag takes Cap1 as the days, even when Cap1 is 0.
            If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado = True Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza = True Then
                'REALIZA EL PAGO POR MES NORMAL POR ELLO NO SE CALCULA
                'QUINCENAL EXCEPTO EL SEGUNDO PERIODO.
                If (TRA.TipoTrabajador.Trim = "CA" Or TRA.TipoTrabajador.Trim = "CB" Or TRA.TipoTrabajador.Trim = "CC") And PERIODO.IsMesFin Then
                    ' For types "CA", "CB" and "CC" in a month-end period, 15 or more period days
                    ' and over 15 worked days give exactly 15.
                    If PERIODO.Dias >= 15 And TRA.DiasTrabajados > 15 Then
                        CONCEPTOS.Item("DVIG").Total = 15
                    Else
                        ' Otherwise DVIG is DiasTrabajados minus DIAS minus DPXP. For example, 15
                        ' - 3 - 0 = 12.
                        CONCEPTOS.Item("DVIG").Total = TRA.DiasTrabajados - CONCEPTOS.Item("DIAS").Total - CONCEPTOS.Item("DPXP").Total
                    End If

                Else
                    CONCEPTOS.Item("DVIG").Total = TRA.DiasTrabajados - CONCEPTOS.Item("DIAS").Total - CONCEPTOS.Item("DPXP").Total
                End If
            Else
                CONCEPTOS.Item("DVIG").Total = TRA.DiasTrabajados - CONCEPTOS.Item("DIAS").Total - CONCEPTOS.Item("DPXP").Total

            End If
            ' A negative result, when vacation and leave exceed worked days, is raised to 0.
            If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias_de_ausentismo"
    ''' <summary>
    ''' Sets absence days "DAUS". A captured count also reduces DVIG by that count, and the worker's
    ''' own DiasAusentismo is added to DAUS without touching DVIG.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
        Try

            If CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CONCEPTOS.Item("DAUS").Capturado = True Then
                ' For example, DVIG 15, Cap1 2 and DiasAusentismo 1 give DAUS 3 and DVIG 13. DVIG
                ' is not floored at zero here.
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1 + TRA.DiasAusentismo
                CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Cap1

            Else
                ' When not captured, DVIG is not reduced, since DiasTrabajados already reflects
                ' those absences.
                CONCEPTOS.Item("DAUS").Total = TRA.DiasAusentismo

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias_de_descanso"
    ''' <summary>
    ''' Copies the worker's DiasDescanso into "DDESC" with no capture option.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias_de_incapacidad"
    ''' <summary>
    ''' Sets disability days "DINCAP". A captured count is subtracted from DVIG, while the worker's
    ''' own DiasIncapacidad leaves DVIG unchanged.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            If CONCEPTOS.Item("DINCAP").Cap1 <> 0 Or CONCEPTOS.Item("DINCAP").Capturado = True Then
                ' DVIG can go below zero here, because the floor in c_DVIG_DIAS_TRABAJADOR_ has
                ' already run.
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
                CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DINCAP").Cap1

            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PIMSP_PROVISION_IMSS"
    ''' <summary>
    ''' Employer social-security provision "PIMSP". It is the sum of eight parts priced from the
    ''' newest dbPORCIMSS row, the worker's risk rate from gdtREgPATRONALES and SueldoIntegrado over
    ''' the period days less disability days, and for some parts less absence days too. "PROIV" and
    ''' "PROCV" keep two of the parts.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim PPC As Double, PPEM As Double, PPEX As Double, PRT As Double, PFA As Double
        Dim DIASI As Integer, DIASCC As Integer
        Dim TOPE As Double
        Dim PERIODO As CLS_PERIODO
        Dim cfp As Double
        Dim ppr As Double
        Dim pdp As Double
        Dim crp As Double
        Dim PCV As Double
        Dim udm As Double
        Dim udmc As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rows() As DataRow, row As DataRow
        Dim tipotar As Double, EXENTO As Double
        Dim SST As Double
        Dim RETIRO As Double, PPcv As Double, CFIJA As Double
        Dim SMP As Double, SMPt As Double, SMPc As Double
        Try
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' udm is SalarioMinimoDf, with ceilings at 25 times it for udmc and 3 times it for
            ' SST.
            udm = gPARAMS02.SalarioMinimoDf
            udmc = udm * 25
            SST = udm * 3

            'Calculo_ImssEmpresa_ACTAS
            rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' Columns read without a DBNull check are converted directly, so a DBNull in any of
            ' them throws into the catch. Only "retiro", "cvp" and "APINF" default to 0.
            If rows.Length > 0 Then
                row = rows(0)
                'CUOTA FIJA
                cfp = row("cfp")
                'PATRONAL
                ppr = row("cpp")
                'PRESTACIONES
                pdp = row("pdp")
                crp = row("crpp")
                PCV = row("ivp")
                'GUARDER
                tipotar = row("guard")
                PFA = row("ivst")
                RETIRO = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
                PPcv = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)

                EXENTO = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
            End If


            DIASI = CONCEPTOS.Item("DAUS").Total 'ACTAS
            DIASCC = CONCEPTOS.Item("DINCAP").Total 'ACTAS
            ' The risk percentage comes from the worker's first employer-registration row, or 0
            ' when there is none.
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                row = rows(0)
                TOPE = row("RIESGO_TRABAJO")
            Else
                TOPE = 0
            End If
            ' The fixed part uses udm over period days minus disability days. For example, 200 *
            ' 15 * 20% gives 600.
            CFIJA = (udm) * (PERIODO.Dias - DIASCC) * ((cfp) / 100)
            ' This part applies only to SueldoIntegrado above SST, and otherwise it is 0.
            If mTRABAJADOR.SueldoIntegrado > SST Then
                PPC = (mTRABAJADOR.SueldoIntegrado - SST) * (PERIODO.Dias - DIASCC) * (ppr / 100)
            Else
                PPC = 0
            End If

            PPEM = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - DIASCC) * (pdp / 100)
            PPEX = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - DIASCC) * (crp / 100)
            ''ACTA 3.1.5
            PRT = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIASCC + DIASI)) * (TOPE / 100)

            ' At or above udmc, this part is priced on udm times PFA instead of the worker's
            ' SueldoIntegrado, over days less disability and absence.
            If mTRABAJADOR.SueldoIntegrado >= udmc Then
                PCV = (udm) * PFA * (PERIODO.Dias - (DIASCC + DIASI)) * (PCV / 100)
            Else
                PCV = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIASCC + DIASI)) * (PCV / 100)
            End If

            ' This part always uses SueldoIntegrado with the rate read from "guard".
            SMP = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIASCC + DIASI)) * (tipotar / 100)

            ' The same udmc test picks the base for SMPt and SMPc. SMPc uses DVIG, DIAS and DPEND,
            ' not the period days.
            If mTRABAJADOR.SueldoIntegrado >= udmc Then
                SMPt = (udm) * PFA * (PERIODO.Dias - (DIASCC + DIASI)) * (PPcv / 100)
                SMPc = (udm) * PFA * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DIAS").Total + CONCEPTOS.Item("DPEND").Total) * (EXENTO / 100)
            Else
                SMPt = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIASCC + DIASI)) * (PPcv / 100)
                SMPc = (mTRABAJADOR.SueldoIntegrado) * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DIAS").Total + CONCEPTOS.Item("DPEND").Total) * (EXENTO / 100)
            End If

            CONCEPTOS.Item("PROIV").Total = PCV
            CONCEPTOS.Item("PROCV").Total = SMPt

            ' The total adds CFIJA, PPC, PPEM, PPEX, PRT, PCV, SMP and SMPt.
            CONCEPTOS.Item("PIMSP").Total = CFIJA + PPC + PPEM + PPEX + PRT + PCV + SMP + SMPt
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PINFP_PROVISION_INFONAVIT"
    ''' <summary>
    ''' Housing provision "PINFP" is 5% of SueldoIntegrado over period days less absence days. For
    ''' example, 500 * 14 * 0.05 = 350. Disability days are not subtracted here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Const Infp As Double = 0.05
        Dim DAUS As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                DAUS = CONCEPTOS.Item("DAUS").Total
                CONCEPTOS.Item("PINFP").Total = .SueldoIntegrado * (mPERIODO.Dias - DAUS) * Infp
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROAG_PROVISION_AGUINALDO"
    ''' <summary>
    ''' Year-end bonus provision "PROAG". The bonus days for the worker's type and seniority are
    ''' looked up in dbTIPOSINTEGRACION and accrued over the paid days at SueldoDiario.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim AG As Double
        Dim ANTIGUEDAD As Integer
        Dim CONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim DiasAguinaldo As Integer
        Dim rows() As DataRow
        Try
            CONCEPTO = mCONCEPTOS
            'Calculo_IntegraDiariaEstatica_ACTAS
            ANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is the count of calendar-year changes between hire and period end, plus 1.
            ' A worker hired late in one year and measured early in the next counts as 2.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rows.Length > 0 Then
                DiasAguinaldo = rows(0)("dias_aguinaldo")
                ' For example, 15 bonus days, 15 paid days and 300 give 15 / 365 * 15 * 300 =
                ' 184.93. With no matching row the provision is 0.
                AG = (DiasAguinaldo / 365) * (CONCEPTO.Item("DVIG").Total + CONCEPTO.Item("DIAS").Total + CONCEPTO.Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
            End If
            CONCEPTO.Item("PROAG").Total = AG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROPV_PROVISION_PRIMA_VACACIONES"
    ''' <summary>
    ''' Vacation-premium provision "PROPV", accrued like "PROAG" from vacation days and the premium
    ''' percentage in dbTIPOSINTEGRACION.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rows() As DataRow
        Dim ANTIGUEDAD, Dias As Integer
        Dim AG, Prima As Double
        Dim Concept As CLS_COLLECTION_CONCEPTOS
        Try
            Concept = mCONCEPTOS
            'Calculo_IntegraDiariaEstatica_ACTAS
            ANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rows.Length > 0 Then
                Dias = rows(0)("dias_vacaciones")
                Prima = rows(0)("porcentaje_prima")
                ' For example, 12 days, 15 paid days, 300 and 25% give 12 / 365 * 15 * 300 * 0.25
                ' = 36.99. With no row the provision is 0.
                AG = (Dias / 365) * (Concept.Item("DVIG").Total + Concept.Item("DIAS").Total + Concept.Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (Prima / 100)
            End If
            Concept.Item("PROPV").Total = AG


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVAC_PROVISION_VACACIONES"
    ''' <summary>
    ''' Vacation provision "PROVAC", the same accrual without the premium percentage.
    ''' </summary>
    Public Function c_PROVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ANTIGUEDAD, Dias As Integer
        Dim AG As Double
        Dim Concept As CLS_COLLECTION_CONCEPTOS
        Dim rows() As DataRow
        Try
            Concept = mCONCEPTOS
            'Calculo_IntegraDiariaEstatica_ACTAS
            ANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rows.Length > 0 Then
                Dias = rows(0)("dias_vacaciones")
                ' For example, 12 / 365 * 15 * 300 gives 147.95.
                AG = (Dias / 365) * (Concept.Item("DVIG").Total + Concept.Item("DIAS").Total + Concept.Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
            End If
            Concept.Item("PROVAC").Total = AG
        Catch ex As Exception
            MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SAR_PROVISION_SAR"
    ''' <summary>
    ''' Retirement provision "SAR" is 2% of SueldoIntegrado over period days less absence days. For
    ''' example, 500 * 14 * 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim DAUS As Integer
        Dim SAR As Double
        Try
            CONCEPTO = mCONCEPTOS
            DAUS = CONCEPTO.Item("DAUS").Total
            SAR = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - DAUS) * 0.02
            CONCEPTO.Item("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERC_PERCEPCIONES"
    ''' <summary>
    ''' Rebuilds "PERC" as the sum of totals of type "P" concepts flagged Totaliza. It also sums
    ''' type "P" concepts of class "AJUSTE" into "NOGR", whether or not they totalise.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Concepto As CLS_CONCEPTO
        Try
            ' Both are reset first, so calling this more than once in a sequence gives the same
            ' sums each time.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += Concepto.Total
                End If
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDU_DEDUCCIONES"
    ''' <summary>
    ''' Rebuilds "DEDU" as the sum of totals of type "D" concepts flagged Totaliza. Additions made
    ''' earlier, such as in d_AJUS_AJUSTES_, are replaced.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Concepto As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CHEQ_NOMINA_ELECTRONICA"
    ''' <summary>
    ''' For card and cheque workers, "CHEQ" becomes PERC minus DEDU. Cash workers are left
    ''' untouched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TOTA_NOMINA_EN_EFECTIVO"
    ''' <summary>
    ''' For cash workers, "TOTA" becomes PERC minus DEDU. Other pay types are left untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CHEQ_NOMINA_ELECTRONICA2"
    ''' <summary>
    ''' Clears "CHEQ", "TOTA" and "TARJ", then puts net pay in the one that matches the pay type.
    ''' Any other type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TC As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            TC = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            ' Clearing all three first means a worker whose pay type changed does not keep net pay
            ' in the old concept.
            CONCEPTOS.Item("CHEQ").Total = 0
            CONCEPTOS.Item("TOTA").Total = 0
            CONCEPTOS.Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS.Item("TARJ").Total = TC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS.Item("CHEQ").Total = TC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS.Item("TOTA").Total = TC
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "EXEN_EXENTOS_NOMINA"
    ''' <summary>
    ''' Rebuilds "EXEN" as the sum of Exento over type "P" concepts with a non-zero Total, plus
    ''' concept "49" whatever its type or Total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Exento As Double
        Dim Concepto As CLS_CONCEPTO
        Try
            Exento = 0
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or Concepto.Clave.Trim = "49" Then
                    Exento += Concepto.Exento
                End If
            Next
            ' This overwrites the additions made by p_10_HORAS_EXTRAS_ and c_49_PREVISION_SOCIAL_.
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "EXEN_DEDUCIBLE"
    ''' <summary>
    ''' Splits "EXEN" by FactorSubcidio, read as a percentage, into "EXDED" and "EXNDE". For
    ''' example, 1000 with 53 gives 530 and 470.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PorcentajeSub As Double
        Dim EXDE As Double
        Dim EXND As Double
        Try
            CONCEPTOS = mCONCEPTOS
            ' A zero factor leaves both concepts with their previous values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                PorcentajeSub = gPARAMS02.FactorSubcidio / 100
                EXDE = CONCEPTOS.Item("EXEN").Total * PorcentajeSub
                EXND = CONCEPTOS.Item("EXEN").Total - EXDE
                CONCEPTOS.Item("EXDED").Total = EXDE
                CONCEPTOS.Item("EXNDE").Total = EXND
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PGR1_PERCEPCION_GRAVADA"
    ''' <summary>
    ''' Rebuilds PGR1, PGR2 and PGR3 from scratch by summing Gravado for concepts under Reglamento
    ''' 80, 86 and 79. Concepts under any other Reglamento count toward none of them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Gravado1 As Double
        Dim Gravado2 As Double
        Dim Gravado3 As Double
        Dim Concepto As CLS_CONCEPTO

        Try

            Gravado1 = 0
            Gravado2 = 0
            Gravado3 = 0
            For Each Concepto In mCONCEPTOS
                With Concepto
                    Select Case .Reglamento
                        Case 80
                            Gravado1 += .Gravado
                        Case 86
                            Gravado2 += .Gravado
                        Case 79
                            Gravado3 += .Gravado
                    End Select
                End With
            Next
            ' These assignments replace the += additions made by p_10, p_30, p_31, p_31A, p_31B
            ' and p_32B whenever this runs after them.
            mCONCEPTOS.Item("PGR1").Total = Gravado1
            mCONCEPTOS.Item("PGR2").Total = Gravado2
            mCONCEPTOS.Item("PGR3").Total = Gravado3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "2%SN"
    ''' <summary>
    ''' Charges "2%SN" on the "P" concepts listed in Conceptos2pSn that totalise and are non-zero,
    ''' at the _2PorcientoSobreNomina rate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Concepto As CLS_CONCEPTO
        Dim buscador2 As String
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each Concepto In mCONCEPTOS
                ' The list is searched for the trimmed key plus a comma, so each listed key must
                ' be followed by a comma. A key that ends another listed key, such as "1" inside
                ' "01,", also matches.
                buscador2 = Concepto.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, buscador2) And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 And Concepto.Totaliza = True Then
                    'COLOCAR EN LA CONFIGCALCULO DE NOMINA LOS CONCEPTOS QUE CONSIDERAN PARA CALCULAR EL 2% SOBRE LA NOMINAS TOTAL
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "NO_CALCULADO_INCAPACITADO"
    ''' <summary>
    ''' Used when a worker is not calculated. It copies the raw day counts and clears net pay for
    ''' the worker's pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(
                              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            'cheques
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                ' Card and cheque workers clear "CHEQ" and everyone else clears "TOTA". "TARJ" is
                ' not cleared.
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else 'EFECTIVO
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Cla_Fla_Flamenco          = 2"
    ''' <summary>
    ''' Fills in type "P" concepts that no specific method set, meaning those whose Total is still
    ''' 0. A captured one takes the first non-zero Cap, and each such concept is then taxed in full
    ''' if its class is "NORMAL".
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                        ByVal Operacion As String)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                ' Only zero totals are touched, so concepts already computed keep their Exento and
                ' Gravado. A concept that was computed to zero gets its split reset here.
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    ' ClaseCon is compared without trimming, so "NORMAL " with a trailing space
                    ' counts as non-taxable.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "fnREGLAMENTO_IMPUESTOS"
    ''' <summary>
    ''' Adds a concept's Total minus Exento to PGR1, PGR2 or PGR3 by its Reglamento of 80, 86 or 79.
    ''' Other values add nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                Select Case .Reglamento
                    Case 80
                        mCONCEPTOS.Item("PGR1").Total += .Total - .Exento
                    Case 86
                        mCONCEPTOS.Item("PGR2").Total += .Total - .Exento
                    Case 79
                        mCONCEPTOS.Item("PGR3").Total += .Total - .Exento
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "fnSALDOsDEDUCCIONES"

    ''' <summary>
    ''' For concepts flagged IsManejaSaldo, a captured positive Cap1 becomes the Total. Otherwise
    ''' the balance calculation runs with IsRestaSaldo inverted.
    ''' </summary>
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.IsManejaSaldo Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 > 0 Then
                            Concepto.Total = Concepto.Cap1
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        CalculaSaldoConcepto(Concepto, mSALDOS, Not Concepto.IsRestaSaldo)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.fnSALDOsDEDUCCIONES : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "fnAplicaSaldoSyDeducciones"
    ''' <summary>
    ''' For every type "D" concept: a captured one takes the first non-zero Cap. Otherwise, when
    ''' AplicaSaldos is set and the concept is flagged IsManejaSaldo, the balance routine runs with
    ''' Operacion. Exento and Gravado are then zeroed.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        ' Non-captured concepts without a balance keep their Total, and the
                        ' specific d_ methods that run afterwards set their own.
                        If Concepto.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                    End If
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is strictly before today, stepping
    ''' back a year when this year's has not yet passed. A 29-February start is moved to the 28th in
    ''' years without that day.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaInicio As Date
        ' Dia holds the month and Mes holds the day, and the strings below are built as
        ' Mes/Dia/year.
        Dim Dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day
        Dim Dif As Integer
        ' The adjustment applies only to day 29 of month 2 when the current year is not a leap
        ' year.
        Dim Year29Feb As Integer = If(Dia = 2 And Mes = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year), 1, 0)
        Dim Anio As String
        If Year29Feb Then
            Anio = CStr(Mes - 1) & "/" & CStr(Dia) & "/" & Date.Now.Year.ToString
        Else
            Anio = CStr(Mes) & "/" & CStr(Dia) & "/" & Date.Now.Year.ToString
        End If
        ' Convert.ToDateTime reads this text with the current culture's date order.
        FechaInicio = Convert.ToDateTime(Anio)
        Dif = DateDiff(DateInterval.Day, FechaInicio, Date.Now)
        ' The anniversary itself gives a difference of 0, so on that day the previous year's date
        ' is returned.
        If Dif > 0 Then
            Return FechaInicio
        Else
            ' The leap-year check is repeated for the previous year, since that year's 29 February
            ' may not exist either.
            Dim Year29FebPasado As Integer = If(Dia = 2 And Mes = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1), 1, 0)
            If Year29FebPasado Then
                Anio = CStr(Mes - 1) & "/" & CStr(Dia) & "/" & CStr(Date.Now.Year - 1)
            Else
                Anio = CStr(Mes) & "/" & CStr(Dia) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(Anio)
        End If
    End Function

#Region "54B ********************************************************** Devolución Menos  Fondo de Ahorro"
    ''' <summary>
    ''' Savings refund "54B": captured values, or the yearly accumulation of "54B" in mANUALES.
    ''' </summary>
    Public Function p_54B_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim Concepto As CLS_CONCEPTO
        Try
            Concepto = mCONCEPTOS.Item("54B")

            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                Concepto.Total = mANUALES.Item("54B").AcumuladoAnual
            End If
        Catch ex As Exception
            MessageBox.Show("p_54B_DEV_fAHORRO_EMPRESA : " & ex.Message)
        End Try
    End Function
#End Region

#Region "54C ********************************************************** Devolución Menos  Fondo de Ahorro"
    ''' <summary>
    ''' Savings refund "54C": captured values, or the yearly accumulation of "54C" in mANUALES.
    ''' </summary>
    Public Function p_54C_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim Concepto As CLS_CONCEPTO
        Try
            Concepto = mCONCEPTOS.Item("54C")

            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                Concepto.Total = mANUALES.Item("54C").AcumuladoAnual
            End If
        Catch ex As Exception
            MessageBox.Show("p_54C_DEV_fAHORRO_TRABAJADOR : " & ex.Message)
        End Try
    End Function
#End Region

#Region "54D ********************************************************** Devolución Menos  Fondo de Ahorro"
    ''' <summary>
    ''' Concept "54D": captured values, or, in a period flagged IsFondoAhorro, the worker's
    ''' Comisiones read as a number by Val. In other periods it is untouched.
    ''' </summary>
    Public Function p_54D_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim Concepto As CLS_CONCEPTO
        Try
            Concepto = mCONCEPTOS.Item("54D")

            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            ElseIf mPERIODO.IsFondoAhorro Then
                If Not mTRABAJADOR.Comisiones Is Nothing Then
                    ' Val takes only the leading number, so text that does not start with a number
                    ' gives 0.
                    Concepto.Total = Val(mTRABAJADOR.Comisiones)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_54D_DEV_fAHORRO_INTERESES : " & ex.Message)
        End Try
    End Function



#End Region

    ''' <summary>
    ''' Savings-fund settlement run. It computes the two remaining refunds and "54D", then rebuilds
    ''' the totals, exemptions, taxable sums, deductions and net pay. Workers not flagged
    ''' CalcularNomina are skipped.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_44B_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44C_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_54D_DEV_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                    ' The percepciones sum runs before the exemption and taxable-base steps and
                    ' again after them, so "PERC" reflects the refunds either way.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Both net-pay routines are called, and each acts only for its own pay type.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

#Region "Batch 2012 "

    ''' <summary>
    ''' Regular payroll run. It computes day counts, earnings, the exempt and taxable sums, tax,
    ''' deductions, rounding, net pay and provisions in an order where each step reads what earlier
    ''' steps wrote. Workers not flagged CalcularNomina only get their raw day counts and cleared
    ''' net pay.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    'obtener los días para el proceso
                    .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Salary needs the final DVIG. The bonuses and premiums follow because the
                    ' integrated rate used below includes "40" and "41", and the averages include
                    ' "22", "23" and "24".
                    .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_22_BONoEFICIENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_BONoCUMPLIMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24_BONoEXITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_25_BENEFICIo2009_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Overtime reads "01", "40" and "41" for its rate, so it must come after the
                    ' premiums.
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'NO CAMBIAR EL ORDEN
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The vacation premium's default reads the "20" total just computed, and both
                    ' "20" and "21" average in "23" and "24".
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' This catch-all runs after every specific percepción, so it only fills
                    ' concepts still at zero.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' EXEN and PGR1, PGR2 and PGR3 are rebuilt from Exento and Gravado here,
                    ' replacing the += posts made by the earlier methods, before any tax reads
                    ' them.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Captured deductions and balances are set before the specific deduction
                    ' methods, which then overwrite their own concepts.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    ' Table code "99" uses the monthly projection, and any other code uses the
                    ' table lookup on PGR1.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' "51B" can zero "51", "51A", "IMP1" and "CRED" in special periods, so it must
                    ' follow the main tax step.
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_59_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_ANTICIPO_DE_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65B_LLEGADAS_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_AYUDA_FUNERAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65D_LLEGADA_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66_DESCUENTO_HORAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_69_CONSUMO_RESTAURANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_79_TINTORERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Alimony reads "51", "51A", "52", "54", "54A", "56", "58" and "65", so it
                    ' runs after them.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Rounding runs before the final sums. c_DEDU_DEDUCCIONES_ and
                    ' c_CHEQ_NOMINA_ELECTRONICA2_ then recompute "DEDU" and the net-pay concepts.
                    .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The net-pay routing clears all three net-pay concepts before filling one,
                    ' unlike the two single-type routines used in the other runs.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Provisions come last, and they read DAUS, DINCAP, DVIG, DIAS and DPEND as
                    ' left by the steps above.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. It computes "30", rebuilds totals and taxable sums, then applies "51B",
    ''' the "51D" adjustment and alimony before net pay and "2%SN".
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' "51B" reads "30" and "EX30" just set by p_30_AGUINALDO_.
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Profit-sharing run. It computes "31", then the projected tax and the extra tax for
    ''' Reglamento 86, then net pay. c_PGR1_PERCEPCION_GRAVADA_ is not called here, so d_51_ISPT_
    ''' reads PGR1 as it stands.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The projection method is used here whatever Tabla_Ispt holds, and
                    ' d_51x_REGLAMENTO_86_PTU_ then adds to the "51" it sets.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special-period run. It computes no concepts and only rebuilds the totals, exemptions,
    ''' taxable sums, deductions and the card or cheque net pay. Unlike the other runs, a worker not
    ''' flagged CalcularNomina is left completely untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
