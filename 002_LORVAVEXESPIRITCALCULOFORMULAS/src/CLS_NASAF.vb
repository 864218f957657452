' Computes payroll amounts for overtime, holiday work, rest-day work, fixed overtime,
' gratifications, double shifts and bonuses, writing Total, Exento, Gravado and Cap1 into the
' concept collection under codes such as "10", "11", "17", "18" and "10C". p_10_HORAS_EXTRAS_
' first merges the time entries by week, then for each week splits overtime into double and triple
' hours and calls the private helpers, which each return a Double array of amount paid, exempt
' part, taxable part and running exempt. A weekly exemption cap is shared by concepts 10, 17, 18
' and 10C in that fixed order, so each later concept can only claim what the earlier ones left.
' Exempt totals land in EX10, EX17 and EX18 and are summed into EXEN, while some taxable parts are
' added to PGR1. p_10C_HORAS_EXTRAS_FIJAS_ reads the exempt parts that p_10_HORAS_EXTRAS_ leaves
' on 10, 17 and 18, so it depends on running after it.
Imports LORVAVEX.ESPIRIT.MOD_KARDEX
Imports LORVAVEX.ESPIRIT.MOD_TICKETS
Imports LORVAVEX.ESPIRIT.MOD_UMEDICA
Imports LORVAVEX.ESPIRIT.MOD_GRUPO_TRABAJADOR

Partial Public Class CLS_NASAF : Implements I_FORMULARIO


    ''' <summary>
    ''' Returns Nothing in every path; its work is done by changing the concept collection passed
    ''' in. If mCONCEPTOSHrs is Nothing, no concept is touched, and any exception is shown in a
    ''' message box and stops the remaining weeks.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            Dim mXPERIODO As CLS_PERIODO = mPERIODO
            Dim mXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSHrcol As CLS_TIEMPoEXTRA_COLLECTION
            Dim mHrs As CLS_TIEMPoEXTRA, mHrsE As CLS_TIEMPoEXTRA, mMontoAnteriorDobles As Double, mMontoAnteriorTriples As Double, mArraNomDobles As Double(), mArraNomTriples As Double(), mArrayNomFestivo As Double(), mArrayNomDescanso As Double(), mArraNomHrsFijas As Double()
            Dim mHrsAcum As Double, nExentos As Integer, nSemanaAnt As Integer
            Dim mExentosAcumCOM As Double, mExentosAcumFES As Double, mExentosAcumDES As Double, mExentosAcumSUM As Double, mExentosAcumAGUI As Double, mExentosAcum As Double
            Dim mTempExentoFES As Double, mTempExentoDES As Double, mTempExentoSUM As Double, mTempExentoAGUI As Double
            Dim mTotalExentoFES As Double, mTotalExentoDES As Double, mTotalExentoSUM As Double, mtotalexentoAGUI As Double
            Dim mExentoAnterior As Double, mExentoActual As Double
            Dim miOQ As Integer, mTopeStr1 As Double, mTopeStr2 As Double, mUMA As Double
            Dim mdias As Integer
            Dim mindice As Integer

            ' Only 10, EX10 and 11 are zeroed here. 17, 18, 10C, EX17, EX18, PGR1 and EXEN are
            ' only added to below, so they must already hold their starting values before this
            ' call.
            mXCONCEPTOS("10").Total = 0
            mXCONCEPTOS("EX10").Total = 0

            mXCONCEPTOS("11").Total = 0

            mExentosAcum = 0

            mCONCEPTOSHrcol = New CLS_TIEMPoEXTRA_COLLECTION

            ' nExentos counts raw entries, not weeks. It is later passed to the helpers, where
            ' SUB_DESCANSO_ uses it as the multiplier of its cap.
            nExentos = 0

            For Each mHrsE In mCONCEPTOSHrs

                nExentos = nExentos + 1

                ' Merges consecutive entries that share a week number into one object keyed by the
                ' week as text, summing every time field. Entries of one week are only merged when
                ' they are adjacent in the input; nSemanaAnt starts at zero before the loop.
                If mHrsE.Semana <> nSemanaAnt Then
                    mHrs = New CLS_TIEMPoEXTRA
                    mHrs.ClaveConcepto = mHrsE.Semana.ToString
                Else
                    mHrs = mCONCEPTOSHrcol(mHrsE.Semana.ToString)
                End If

                mHrs.DescansoActuales += mHrsE.DescansoActuales
                mHrs.DescansoAnteriores += mHrsE.DescansoAnteriores
                mHrs.DescansoTotal += mHrsE.DescansoTotal
                mHrs.FestivoActual += mHrsE.FestivoActual
                mHrs.FestivoAnteriores += mHrsE.FestivoAnteriores
                mHrs.FestivoTotal += mHrsE.FestivoTotal
                mHrs.HorasExtraActuales += mHrsE.HorasExtraActuales
                mHrs.HorasExtraAnteriores += mHrsE.HorasExtraAnteriores
                mHrs.HorasExtraTotales += mHrsE.HorasExtraTotales
                mHrs.HorasExtra_fijas += mHrsE.HorasExtra_fijas


                mHrs.ClavePeriodo = mHrsE.ClavePeriodo
                mHrs.Semana = mHrsE.Semana


                mCONCEPTOSHrcol.Add(mHrs)

                nSemanaAnt = mHrsE.Semana

            Next
            ' Reset so that the first merged week in the second loop counts as a new week and
            ' starts with zero accumulated exemption.
            nSemanaAnt = 0

            'UMA

            mUMA = IIf(mXCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            For Each mHrsE In mCONCEPTOSHrcol

                ' Periods whose category starts with Q get ten days, others five. mTopeStr2 is the
                ' exemption still available this week: a base of 100 gives 500 for a weekly period
                ' and 1000 for a Q period. Each concept below subtracts what it claims, and the
                ' value is clamped so it never goes below zero.
                mdias = IIf(Mid(mXPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                'UMA

                mTopeStr2 = mUMA * mdias

                ' mExentosAcum carries the exempt amount already reported to the helpers within
                ' the same week. It is cleared when the week changes.
                If mHrsE.Semana <> nSemanaAnt Then mExentosAcum = 0

                mHrsAcum = nExentos

                ' Hours threshold: the first 9 overtime hours (18 for Q periods) are paid double
                ' and the rest triple. For example, 12 current hours in a weekly period add 9 to
                ' HorasExtraDobles and 3 to HorasExtraTriples, while 6 hours give 6 and 0.
                mindice = IIf(Mid(mXPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                miOQ = mindice

                mHrsE.HorasExtraDobles += IIf(mHrsE.HorasExtraActuales >= miOQ, miOQ, mHrsE.HorasExtraActuales)
                mHrsE.HorasExtraTriples += IIf(mHrsE.HorasExtraActuales >= miOQ, mHrsE.HorasExtraActuales - miOQ, 0)

                ' The flag is read from mHrs. When it is set, this week contributes nothing to any
                ' concept.
                If Not mHrs.IsSemanaTrunca Then

                    ' Helper result layout: index 0 is the amount paid, 1 the exempt part, 2 the
                    ' taxable part, and 3 the exempt accumulated for the week including this call.
                    mArraNomDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHrsE.HorasExtraDobles, 0, mHrsAcum, mExentosAcum, mXCONCEPTOS("10").Exento_UMA)

                    mXCONCEPTOS("10").Cap1 += mHrsE.HorasExtraDobles
                    mXCONCEPTOS("10").Total += mArraNomDobles(0)
                    mExentosAcum = mExentosAcum + mArraNomDobles(3)
                    mExentoActual = mArraNomDobles(1)

                    ' When the helper's exempt part reaches what is left of the cap, only that
                    ' remainder is exempt and the cap is used up. Otherwise the whole exempt part
                    ' is taken, the taxable part goes to PGR1, and the cap shrinks. Gravado is
                    ' recomputed from the running Total each time, so it stays equal to Total
                    ' minus Exento.
                    If mExentoActual >= mTopeStr2 Then

                        mXCONCEPTOS("EX10").Total += mTopeStr2
                        mXCONCEPTOS("10").Exento += mTopeStr2
                        mXCONCEPTOS("10").Gravado = mXCONCEPTOS("10").Total - mXCONCEPTOS("10").Exento

                        mTopeStr2 = 0
                    Else
                        mXCONCEPTOS("EX10").Total += mArraNomDobles(1)
                        mXCONCEPTOS("PGR1").Total += mArraNomDobles(2)
                        mXCONCEPTOS("10").Exento += mArraNomDobles(1)
                        mXCONCEPTOS("10").Gravado = mXCONCEPTOS("10").Total - mXCONCEPTOS("10").Exento

                        mTopeStr2 -= mArraNomDobles(1)
                        mTopeStr2 = IIf(mTopeStr2 <= 0.0, 0, mTopeStr2)
                    End If

                    ' Triple hours are never exempt: concept 11 keeps Exento at zero, and the
                    ' whole amount counts as taxable in both 11 and PGR1.
                    mArraNomTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHrsE.HorasExtraTriples)

                    mXCONCEPTOS("11").Cap1 += mHrsE.HorasExtraTriples
                    mXCONCEPTOS("11").Total += mArraNomTriples(0)
                    mXCONCEPTOS("PGR1").Total += mArraNomTriples(2)
                    mXCONCEPTOS("11").Exento = 0
                    mXCONCEPTOS("11").Gravado = mXCONCEPTOS("11").Total - mXCONCEPTOS("11").Exento

                    'CONTINUACION PARA DIAS FESTIVOS

                    mArrayNomFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHrsE.FestivoActual, 0, mHrsAcum, mExentosAcum, mXCONCEPTOS("17").Exento_UMA)

                    ' Holiday days pass concept 17's own UMA flag to the helper. They are still
                    ' limited by mTopeStr2, which was built from concept 10's base and has already
                    ' been reduced by the double hours.
                    mXCONCEPTOS("17").Cap1 += mHrsE.FestivoActual
                    mXCONCEPTOS("17").Total += mArrayNomFestivo(0)
                    mExentosAcum = mExentosAcum + mArrayNomFestivo(3)
                    mExentoActual = mArrayNomFestivo(1)

                    ' While cap remains, the exempt part is limited to it. Once the cap is already
                    ' zero, nothing is added as exempt and Gravado is only refreshed, so the whole
                    ' holiday pay stays taxable.
                    If mExentoActual >= mTopeStr2 Then

                        If mTopeStr2 > 0 Then
                            mXCONCEPTOS("EX17").Total += mTopeStr2
                            mXCONCEPTOS("17").Exento += mTopeStr2
                            mXCONCEPTOS("17").Gravado = mXCONCEPTOS("17").Total - mXCONCEPTOS("17").Exento

                            mTopeStr2 = 0
                        Else
                            If mXCONCEPTOS("17").Total <> 0 Then
                                mXCONCEPTOS("EX17").Total += 0
                                mXCONCEPTOS("17").Exento += 0
                                mXCONCEPTOS("17").Gravado = mXCONCEPTOS("17").Total - mXCONCEPTOS("17").Exento

                                mTopeStr2 = 0
                            End If
                        End If

                    Else
                        ' Below the cap, a non-zero exempt part is taken in full and subtracted
                        ' from the cap, clamped at zero.
                        If mExentoActual <> 0 Then
                            mXCONCEPTOS("EX17").Total += mExentoActual
                            mXCONCEPTOS("17").Exento += mExentoActual
                            mXCONCEPTOS("17").Gravado = mXCONCEPTOS("17").Total - mXCONCEPTOS("17").Exento

                            mTopeStr2 -= mExentoActual
                            mTopeStr2 = IIf(mTopeStr2 <= 0.0, 0, mTopeStr2)


                        ElseIf mXCONCEPTOS("17").Total <> 0 And mExentoActual > 0 Then
                            mXCONCEPTOS("EX17").Total += 0
                            mXCONCEPTOS("17").Exento += 0
                            mXCONCEPTOS("17").Gravado = mXCONCEPTOS("17").Total - mXCONCEPTOS("17").Exento

                            mTopeStr2 = 0
                        End If

                    End If

                    '----SE CALCULA DESCANSO SALARIADO POR LAY-------

                    mArrayNomDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHrsE.DescansoActuales, 0, mHrsAcum, mExentosAcum, mXCONCEPTOS("18").Exento_UMA)

                    ' Rest days follow the same pattern as double hours, using concept 18, its
                    ' exempt counter EX18, and the same shared cap.
                    mXCONCEPTOS("18").Cap1 += mHrsE.DescansoActuales
                    mXCONCEPTOS("18").Total += mArrayNomDescanso(0)
                    mExentosAcum = mExentosAcum + mArrayNomDescanso(3)
                    mExentoActual = mArrayNomDescanso(1)

                    If mExentoActual >= mTopeStr2 Then

                        mXCONCEPTOS("EX18").Total += mTopeStr2
                        mXCONCEPTOS("18").Exento += mTopeStr2
                        mXCONCEPTOS("18").Gravado = mXCONCEPTOS("18").Total - mXCONCEPTOS("18").Exento

                        mTopeStr2 = 0
                    Else
                        mXCONCEPTOS("EX18").Total += mArrayNomDescanso(1)
                        mXCONCEPTOS("PGR1").Total += mArrayNomDescanso(2)
                        mXCONCEPTOS("18").Exento += mArrayNomDescanso(1)
                        mXCONCEPTOS("18").Gravado = mXCONCEPTOS("18").Total - mXCONCEPTOS("18").Exento

                        mTopeStr2 -= mArrayNomDescanso(1)
                        mTopeStr2 = IIf(mTopeStr2 <= 0.0, 0, mTopeStr2)
                    End If

                    '-------------------HORAS EXTRAS FIJAS-----------------
                    mArraNomHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHrsE.HorasExtra_fijas, 0, mHrsAcum, mExentosAcum, mXCONCEPTOS("10C").Exento_UMA)

                    ' Fixed overtime is recorded under 10C, but its exempt part is added to EX10
                    ' rather than to a counter of its own. Index 1 here is the exempt part for
                    ' this call alone, because SUB_HORAS_EXTRAS_FIJAS_P_ does not accumulate.
                    mXCONCEPTOS("10C").Cap1 += mHrsE.HorasExtra_fijas
                    mXCONCEPTOS("10C").Total += mArraNomHrsFijas(0)
                    mExentosAcum = mExentosAcum + mArraNomHrsFijas(1)
                    mExentoActual = mArraNomHrsFijas(1)

                    ' There are three cases. If the exempt part reaches a positive remaining cap,
                    ' only the cap is exempt. If it fits below a positive cap, it is taken in
                    ' full. If the cap is exhausted or nothing is exempt, 10C stays fully taxable
                    ' and the cap is set to zero.
                    If mExentoActual >= mTopeStr2 And mTopeStr2 > 0 Then
                        mXCONCEPTOS("EX10").Total += mTopeStr2
                        mXCONCEPTOS("10C").Exento += mTopeStr2
                        mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total - mXCONCEPTOS("10C").Exento
                        mTopeStr2 = 0


                    ElseIf mExentoActual > 0 And mTopeStr2 > 0 And mExentoActual < mTopeStr2 Then
                        mXCONCEPTOS("EX10").Total += mArraNomHrsFijas(1)
                        mXCONCEPTOS("10C").Exento += mArraNomHrsFijas(1)
                        mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total - mXCONCEPTOS("10C").Exento
                        mTopeStr2 -= mArrayNomDescanso(1)
                        mTopeStr2 = IIf(mTopeStr2 <= 0.0, 0, mTopeStr2)


                    ElseIf mXCONCEPTOS("10C").Total <> 0 And mExentoActual >= 0 Then
                        mXCONCEPTOS("EX10").Total += 0
                        mXCONCEPTOS("10C").Exento += 0
                        mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total - mXCONCEPTOS("10C").Exento
                        mTopeStr2 = 0


                    End If

                    nSemanaAnt = mHrsE.Semana

                End If

            Next


            'SE AGREGA EL PROCEDIMIENTO PARA APLICAR LA REGLA DE CONTROL DE EXENTOS PARA ESTA FO, DE ACUERDO A LA RCFDF 2008, RESOLUCIÓN MISCELANEA FISCAL 2007, REGLA 2.1.6.

            'Se hace nueva variable en donde se juntan todos los exentos para hacer la comprobación.
            mXCONCEPTOS("EXEN").Total += mXCONCEPTOS("EX10").Total
            ' EX17 and EX18 join EX10 here. The fixed-overtime exempt already sits inside EX10, so
            ' it is counted once.
            mXCONCEPTOS("EXEN").Total += mXCONCEPTOS("EX17").Total
            mXCONCEPTOS("EXEN").Total += mXCONCEPTOS("EX18").Total



        Catch ex As Exception

            ' The error is only displayed. The function then returns Nothing, and the concepts
            ' keep whatever was written before the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Double-time pay: the hourly rate is the daily wage divided by 8, times 2. Hours of zero or
    ''' less return an all-zero five-element array, and index 4 is never set. Wages at or below the
    ''' minimum wage make the whole amount exempt; otherwise half is exempt, up to ExentoDia, which
    ''' is the base times 5 or 10 days depending on the period category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mXPERIODO As CLS_PERIODO
        Dim mXTRABAJADOR As CLS_TRABAJADORc
        Dim MontoDia As Double
        Dim ExentoDia As Double
        Dim Result(4) As Double

        Try
            mXTRABAJADOR = mTRABAJADOR
            mXPERIODO = mPERIODO

            If Horas > 0 Then

                Dim mUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mdias As Double = IIf(Mid(mXPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                ExentoDia = mUMA * mdias

                ' For example, a daily wage of 400 and 9 hours gives 400 / 8 * 2 * 9 = 900. With a
                ' base of 100 in a weekly period, ExentoDia is 500, so 450 is exempt and 450
                ' taxable.
                Result(0) = mXTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                If mXTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Result(1) = Result(0)
                    Result(3) = Result(0)

                Else
                    If Result(0) / 2 <= ExentoDia Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ExentoDia
                        Result(2) = Result(0) - ExentoDia
                        Result(3) = ExentoDia
                    End If
                End If
                ' Limits the week's total exempt, where AcumEx is what earlier calls already
                ' claimed. With AcumEx 200 and 450 here, 650 exceeds 500, so the exempt part drops
                ' to 300 and index 3 becomes 500; index 2 keeps its earlier value.
                If AcumEx + Result(3) > ExentoDia Then

                    Result(1) = ExentoDia - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = ExentoDia

                Else
                    Result(3) = AcumEx + Result(3)
                End If

            End If

            Return Result

        Catch ex As Exception

            ' On failure no array is returned and the function yields Nothing, so the caller's
            ' indexing fails and is caught by the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Triple-time pay: the daily wage divided by 8, times 3 per hour, so a wage of 400 and 3 hours
    ''' gives 450. The amount goes into index 0 and, as taxable, into index 2; indexes 1 and 3 stay
    ''' zero, so nothing is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim mXTRABAJADOR As CLS_TRABAJADORc
        Dim MontoDia As Double
        Dim ExentoDia As Double
        Dim Result(3) As Double


        Try
            mXTRABAJADOR = mTRABAJADOR

            If Horas > 0 Then

                Result(0) = mXTRABAJADOR.SueldoDiario / 8 * 3 * Horas

                Result(2) = Result(0)

                Result(2) = Result(0)
            End If

            Return Result

        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Holiday pay at twice the daily wage per day. Unlike the hours helpers, the cap grows with
    ''' the number of days, and the low-wage test compares the wage with the chosen base instead of
    ''' the minimum wage.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim mXPERIODO As CLS_PERIODO
            Dim mXTRABAJADOR As CLS_TRABAJADORc
            Dim MontoDia As Double
            Dim ExentoDia As Double
            Dim Result(4) As Double

            mXTRABAJADOR = mTRABAJADOR
            mXPERIODO = mPERIODO

            If Dias > 0 Then

                Dim mUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The incoming nExentos is replaced by the number of days rounded up: 1.5 days
                ' gives 2, and 2 days stays 2. With a base of 100, ExentoDia becomes 100 * 5 * 2 =
                ' 1000.
                nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ExentoDia = mUMA * 5 * nExentos

                ' For example, a daily wage of 400 and 1.5 days pays 1200. Half of that is 600,
                ' which is under 1000, so 600 is exempt and 600 taxable.
                Result(0) = mXTRABAJADOR.SueldoDiario * 2 * Dias

                If mXTRABAJADOR.SueldoDiario <= mUMA Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)
                Else
                    If Result(0) / 2 <= ExentoDia Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ExentoDia
                        Result(2) = Result(0) - ExentoDia
                        Result(3) = ExentoDia
                    End If
                End If
                If AcumEx + Result(3) > ExentoDia Then
                    Result(1) = ExentoDia - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = ExentoDia
                Else
                    Result(3) = AcumEx + Result(3)
                End If

            End If

            Return Result

        Catch ex As Exception

            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Rest-day pay at twice the daily wage per day, split the same way as in SUB_FESTIVO_. Here
    ''' nExentos is used as given, as the multiplier of the cap. p_10_HORAS_EXTRAS_ passes the count
    ''' of raw time entries, so three entries with a base of 100 give an ExentoDia of 1500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim mXPERIODO As CLS_PERIODO
            Dim mXTRABAJADOR As CLS_TRABAJADORc
            Dim MontoDia As Double
            Dim ExentoDia As Double
            Dim Result(4) As Double


            mXTRABAJADOR = mTRABAJADOR
            mXPERIODO = mPERIODO

            If Dias > 0 Then

                Dim mUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ExentoDia = mUMA * 5 * nExentos

                ' A daily wage at or below the base makes the whole amount exempt with nothing
                ' taxable. For example, a wage of 90 against a base of 100 for 1 day pays 180, all
                ' of it exempt.
                Result(0) = mXTRABAJADOR.SueldoDiario * 2 * Dias
                If mXTRABAJADOR.SueldoDiario <= mUMA Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)
                Else
                    If Result(0) / 2 <= ExentoDia Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ExentoDia
                        Result(2) = Result(0) - ExentoDia
                        Result(3) = ExentoDia
                    End If
                End If
                ' Index 3 returns AcumEx plus this call's exempt part, capped at ExentoDia, and
                ' the exempt part is cut to whatever room is left, never below zero.
                If AcumEx + Result(3) > ExentoDia Then
                    Result(1) = ExentoDia - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = ExentoDia
                Else
                    Result(3) = AcumEx + Result(3)
                End If

            End If

            Return Result

        Catch ex As Exception

            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Fixed overtime pay: the hourly rate is the daily wage divided by 7, times 2. The cap is
    ''' always five times the base, whatever the period category. There is no check against AcumEx,
    ''' so index 3 reflects this call only.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mXPERIODO As CLS_PERIODO
        Dim mXTRABAJADOR As CLS_TRABAJADORc
        Dim MontoDia As Double
        Dim ExentoDia As Double
        Dim Result(4) As Double

        Try
            mXTRABAJADOR = mTRABAJADOR
            mXPERIODO = mPERIODO

            If Horas > 0 Then

                Dim mUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ExentoDia = mUMA * 5


                ' For example, a daily wage of 350 and 10 hours pays 350 / 7 * 2 * 10 = 1000. With
                ' a base of 100 the cap is 500, and half of 1000 equals it, so 500 is exempt.
                Result(0) = mXTRABAJADOR.SueldoDiario / 7 * 2 * Horas

                If mXTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    Result(1) = Result(0)
                    Result(3) = Result(0)

                Else
                    If Result(0) / 2 <= ExentoDia Then
                        Result(1) = Result(0) / 2
                        Result(2) = Result(0) / 2
                        Result(3) = Result(0) / 2
                    Else
                        Result(1) = ExentoDia
                        Result(2) = Result(0) - ExentoDia
                        Result(3) = ExentoDia
                    End If
                End If

            End If

            Return Result

        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Recomputes fixed overtime from the captured hours in Cap1, replacing the Total that
    ''' p_10_HORAS_EXTRAS_ built for 10C, and resets Exento and Gravado before splitting again. When
    ''' the concept is not captured, nothing changes. Returns Nothing.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            Dim mXPERIODO As CLS_PERIODO = mPERIODO
            Dim mXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mXTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mUMA As Double
            Dim miOQ As Double

            If mXCONCEPTOS("10C").Capturado Then
                mXCONCEPTOS("10C").Total = mXCONCEPTOS("10C").Cap1 * (mXTRABAJADOR.SueldoDiario / 7) * 2
                mXCONCEPTOS("10C").Exento = 0
                mXCONCEPTOS("10C").Gravado = 0

                ' The base here depends on the AplicaUma text being SI, not on the Exento_UMA flag
                ' used elsewhere. The cap miOQ is five times that base.
                mUMA = IIf(mXCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                miOQ = mUMA * 5

                If mXCONCEPTOS("10C").Total <> 0 Then

                    ' Wages at or below the base leave the whole amount exempt; otherwise half is
                    ' exempt up to miOQ and the rest is taxable.
                    If mXTRABAJADOR.SueldoDiario <= mUMA Then

                        mXCONCEPTOS("10C").Exento = mXCONCEPTOS("10C").Total
                        mXCONCEPTOS("10C").Gravado = 0

                    Else
                        If mXCONCEPTOS("10C").Total / 2 <= miOQ Then

                            mXCONCEPTOS("10C").Exento = mXCONCEPTOS("10C").Total / 2
                            mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total / 2

                        Else

                            mXCONCEPTOS("10C").Exento = miOQ
                            mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total - miOQ

                        End If

                        'FORMULA DEL CONTROL DE EXENTOS PARA QUE NO EXCEDA LA SUMA DE TODAS
                        'LAS PREPERCEPCIONES QUE MANEJAN EXENTOS, DE ACUERDO A LA RCFDF, RESOLUCION MISCELANEA FISCAL 2007, REGLA 2.1.6. 

                        Dim mControlExcentos As Double
                        ' Reads the exempt parts left on 10, 17 and 18 by p_10_HORAS_EXTRAS_. When
                        ' their sum exceeds miOQ, none of 10C is exempt: with miOQ 500 and 300 +
                        ' 150 + 100 = 550, 10C becomes fully taxable.
                        mControlExcentos = mXCONCEPTOS("10").Exento + mXCONCEPTOS("17").Exento + mXCONCEPTOS("18").Exento
                        If mControlExcentos > miOQ Then
                            mXCONCEPTOS("10C").Exento = 0
                            mXCONCEPTOS("10C").Gravado = mXCONCEPTOS("10C").Total
                        End If

                    End If

                    ' Runs whenever Total is non-zero, including the low-wage branch, so EX10 and
                    ' EXEN grow by the 10C exempt part each time this method is called.
                    mXCONCEPTOS("EX10").Total += mXCONCEPTOS("10C").Exento
                    mXCONCEPTOS("EXEN").Total += mXCONCEPTOS("10C").Exento

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gratification: Total takes Cap1 only when the concept is captured and the period starts a
    ''' month; otherwise the Total already on the concept is kept. It is always added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Function p_13_GRATIFICACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mXPERIODO As CLS_PERIODO = mPERIODO

            If mXCONCEPTOS("13").Capturado And mXPERIODO.IsMesInicio Then
                mXCONCEPTOS("13").Total = mXCONCEPTOS("13").Cap1
            End If
            mXCONCEPTOS("PGR1").Total += mXCONCEPTOS("13").Total
            mXCONCEPTOS("13").Exento = 0
            mXCONCEPTOS("13").Gravado = mXCONCEPTOS("13").Total - mXCONCEPTOS("13").Exento

        Catch ex As Exception

            MessageBox.Show("p_13_GRATIFICACIONES: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 times twice the daily wage in every branch, which is zero when Cap1
    ''' is zero, plus Cap2 as a fixed amount. For example, Cap1 1, a wage of 400 and Cap2 100 give
    ''' 900, all taxable and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mXCONCEPTOS("15").Capturado Then
                If mXCONCEPTOS("15").Cap1 <> 0 Then
                    mXCONCEPTOS("15").Total = mXCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
                Else
                    mXCONCEPTOS("15").Total = 0
                End If
            Else
                mXCONCEPTOS("15").Total = mXCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
            End If

            mXCONCEPTOS("15").Total += mXCONCEPTOS("15").Cap2

            mXCONCEPTOS("PGR1").Total += mXCONCEPTOS("15").Total

            mXCONCEPTOS("15").Exento = 0
            mXCONCEPTOS("15").Gravado = mXCONCEPTOS("15").Total - mXCONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Bonus: Total becomes Cap2 when the concept is captured and otherwise stays as it was. The
    ''' whole amount is taxable.
    ''' </summary>
    Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mXCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mXCONCEPTOS("16").Capturado Then

                mXCONCEPTOS("16").Total = mXCONCEPTOS("16").Cap2

            End If

            mXCONCEPTOS("16").Exento = 0
            mXCONCEPTOS("16").Gravado = mXCONCEPTOS("16").Total - mXCONCEPTOS("16").Exento


        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try

    End Function


End Class
