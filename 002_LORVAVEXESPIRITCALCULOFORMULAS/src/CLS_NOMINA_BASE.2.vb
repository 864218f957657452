' Computes overtime, double-shift, worked-holiday, worked-rest-day and Sunday-premium pay for one
' worker and period, and writes each result into a concept collection keyed by strings such as
' "10", "17" or "19". Each amount is split into an exempt part and a taxable part, where the
' exempt part is capped by multiples of the minimum wage from GetSalarioMinimo_ and Gravado is set
' to Total minus Exento. p_10_HORAS_EXTRAS_ groups time records by week and feeds them through the
' private SUB_ helpers. Each helper returns a Double array of amount, exempt, taxable and running
' exempt sum, and the caller passes that running sum (PGR1) on to the next helper within a week.
' p_10 and p_19 add their EX concepts into "EXEN", and errors are shown in a message box rather
' than raised.
Imports Procnasa.MOD_CADENAS
Imports Procnasa.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.CLS_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NOMINA_BASE : Implements I_FORMULARIO

#Region " SUBS/COMPUESTOS "

    ''' <summary>
    ''' Splits each week's actual overtime into the first 9 hours (concept "10") and the remainder
    ''' ("11"), then prices worked holidays ("17"), worked rest days ("18") and fixed overtime
    ''' ("10C"). A per-week exemption budget is consumed in order by "10", "17" and "18": the
    ''' minimum wage times 10 when Categoria starts with "Q", otherwise times 5. Returns Nothing;
    ''' all output goes into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Horas extras
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try


            Dim mPRIMERS, i, TH As Integer
            Dim td, VD, VT, mSalarioMinimo As Double
            Dim T() As Double
            Dim mc As CLS_TIEMPoEXTRA
            Dim mce As CLS_TIEMPoEXTRA
            Dim mCeCo As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR
            mCeCo = mCONCEPTOS



            ' Only "10", "EX10" and "11" are zeroed here. "10C", "17", "18", "EX17" and "EX18"
            ' keep whatever they held and are added to, so their earlier values flow into the sums
            ' and into "EXEN".
            mCeCo.Item("10").Total = 0
            mCeCo.Item("EX10").Total = 0
            mCeCo.Item("11").Total = 0
            Dim PGR1 As Double = 0
            Dim mce2 As New CLS_TIEMPoEXTRA_COLLECTION
            i = 0
            ' Merges consecutive records with the same Semana into one CLS_TIEMPoEXTRA per week,
            ' keyed by the week number as text. mPRIMERS holds the previous record's week, so
            ' records of one week are merged only when they arrive next to each other. i ends as
            ' the count of input records, not of weeks.
            For Each mc In mCONCEPTOSHrs
                i = i + 1
                If Not mc.Semana = mPRIMERS Then
                    mce = New CLS_TIEMPoEXTRA
                    mce.ClaveConcepto = mc.Semana.ToString
                Else
                    ' Same week as the previous record: fetch the entry already started for it and
                    ' keep adding to it.
                    mce = mce2(mc.Semana.ToString)
                End If
                mce.DescansoActuales += (mc.DescansoActuales)
                mce.DescansoAnteriores += (mc.DescansoAnteriores)
                mce.DescansoTotal += mc.DescansoTotal
                mce.FestivoActual += (mc.FestivoActual)
                mce.FestivoAnteriores += (mc.FestivoAnteriores)
                mce.FestivoTotal += mc.FestivoTotal
                mce.HorasExtraActuales += (mc.HorasExtraActuales)
                mce.HorasExtraAnteriores += (mc.HorasExtraAnteriores)
                mce.HorasExtraTotales += mc.HorasExtraTotales
                mce.HorasExtra_fijas += mc.HorasExtra_fijas
                mce.ClavePeriodo = mc.ClavePeriodo
                mce.Semana = mc.Semana
                mce2.Add(mce)
                mPRIMERS = mc.Semana
            Next
            mPRIMERS = 0
            ' The minimum wage is read once and reused for every week's budget below.
            mSalarioMinimo = GetSalarioMinimo_(mTr, mT)
            For Each mc In mce2
                Dim vr As Integer
                ' Budget multiplier is 10 for a Categoria beginning with "Q", otherwise 5. A
                ' minimum wage of 200 gives a budget of 2000 or 1000. misvacas is rebuilt on each
                ' pass, so the budget applies per grouped entry.
                vr = IIf(Mid(mT.Categoria, 1, 1) = "Q", 10, 5)
                Dim misvacas As Double
                misvacas = mSalarioMinimo * vr
                ' PGR1 carries the accumulated exempt amount between helper calls and restarts at
                ' 0 when the week changes.
                If Not mc.Semana = mPRIMERS Then
                    PGR1 = 0
                End If
                ' a (the record count) is passed to the helpers as their nExentos argument. Only
                ' SUB_DESCANSO_ uses it, as the number of minimum-wage-times-5 slices in its cap.
                Dim a As Double = i
                Dim num As Integer
                num = IIf(Mid(mT.Categoria, 1, 1) = "Q", 18, 9)

                Dim op As Integer = 9

                ' Hours up to 9 count as doubles and any excess as triples: 12 actual hours add 9
                ' to HorasExtraDobles and 3 to HorasExtraTriples. Both use +=, so values already
                ' on the entry are kept.
                mc.HorasExtraDobles += (IIf(mc.HorasExtraActuales >= op, op, mc.HorasExtraActuales))
                mc.HorasExtraTriples += IIf(mc.HorasExtraActuales >= op, mc.HorasExtraActuales - op, 0)
                ' The flag read here is on mce, the last entry built by the grouping loop, not on
                ' the current week mc.
                If Not mce.IsSemanaTrunca Then
                    ' T(0) is the pay, T(1) the exempt part and T(3) the running exempt sum
                    ' including PGR1. Adding T(3) back into PGR1 feeds the next helper.
                    T = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mc.HorasExtraDobles, 0, a, PGR1)
                    mCeCo.Item("10").Cap1 = mCeCo.Item("10").Cap1 + mc.HorasExtraDobles
                    mCeCo.Item("10").Total = mCeCo.Item("10").Total + T(0)
                    PGR1 = PGR1 + T(3)
                    td = T(1)
                    ' The exempt part is limited by what remains of this week's budget. If the
                    ' helper allows 700 and 400 remain, 400 is exempt and the budget drops to 0.
                    ' If it allows 300, all 300 is exempt and 100 remains.
                    If td >= misvacas Then
                        mCeCo.Item("EX10").Total = mCeCo.Item("EX10").Total + misvacas
                        mCeCo.Item("10").Exento = mCeCo.Item("10").Exento + misvacas
                        mCeCo.Item("10").Gravado = mCeCo.Item("10").Total - mCeCo.Item("10").Exento
                        misvacas = 0
                    Else
                        mCeCo.Item("EX10").Total = mCeCo.Item("EX10").Total + T(1)
                        mCeCo.Item("10").Exento = mCeCo.Item("10").Exento + T(1)
                        mCeCo.Item("10").Gravado = mCeCo.Item("10").Total - mCeCo.Item("10").Exento
                        misvacas -= T(1)
                        misvacas = IIf(misvacas <= 0, 0, misvacas)
                    End If
                    ' Triple hours get no exemption: the helper leaves T(1) at 0, so the whole
                    ' amount is taxable.
                    T = SUB_HORAS_EXTRAS_TRIPLES_01_(mTr, mc.HorasExtraTriples)
                    mCeCo.Item("11").Cap1 = mCeCo.Item("11").Cap1 + mc.HorasExtraTriples
                    mCeCo.Item("11").Total = mCeCo.Item("11").Total + T(0)
                    mCeCo.Item("11").Exento = 0
                    mCeCo.Item("11").Gravado = mCeCo.Item("11").Total - mCeCo.Item("11").Exento

                    'festivo
                    T = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mc.FestivoActual, 0, a, PGR1)
                    mCeCo.Item("17").Cap1 = mCeCo.Item("17").Cap1 + mc.FestivoActual
                    mCeCo.Item("17").Total = mCeCo.Item("17").Total + T(0)
                    PGR1 = PGR1 + T(3)
                    td = T(1)
                    ' Holiday pay draws on whatever budget the doubles left over. When the budget
                    ' is already 0 but "17" has a total, 0.01 is still recorded as exempt.
                    If td >= misvacas Then
                        If misvacas > 0 Then
                            mCeCo.Item("EX17").Total = mCeCo.Item("EX17").Total + misvacas
                            mCeCo.Item("17").Exento = mCeCo.Item("17").Exento + misvacas
                            mCeCo.Item("17").Gravado = mCeCo.Item("17").Total - mCeCo.Item("17").Exento
                            misvacas = 0
                        Else
                            If Not mCeCo.Item("17").Total = 0 Then
                                mCeCo.Item("EX17").Total = mCeCo.Item("EX17").Total + 0.01
                                mCeCo.Item("17").Exento = mCeCo.Item("17").Exento + 0.01
                                mCeCo.Item("17").Gravado = mCeCo.Item("17").Total - mCeCo.Item("17").Exento
                                misvacas = 0
                            End If
                        End If
                    Else
                        If Not td = 0 Then
                            mCeCo.Item("EX17").Total = mCeCo.Item("EX17").Total + td
                            mCeCo.Item("17").Exento = mCeCo.Item("17").Exento + td
                            mCeCo.Item("17").Gravado = mCeCo.Item("17").Total - mCeCo.Item("17").Exento
                            misvacas -= td
                            misvacas = IIf(misvacas <= 0, 0, misvacas)
                        Else
                            If Not mCeCo.Item("17").Total = 0 And td > 0 Then
                                mCeCo.Item("EX17").Total = mCeCo.Item("EX17").Total + 0.01
                                mCeCo.Item("17").Exento = mCeCo.Item("17").Exento + 0.01
                                mCeCo.Item("17").Gravado = mCeCo.Item("17").Total - mCeCo.Item("17").Exento
                                misvacas = 0
                            End If
                        End If
                    End If

                    'descanso
                    T = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mc.DescansoActuales, 0, a, PGR1)
                    mCeCo.Item("18").Cap1 = mCeCo.Item("18").Cap1 + mc.DescansoActuales
                    mCeCo.Item("18").Total = mCeCo.Item("18").Total + T(0)
                    PGR1 = PGR1 + T(3)
                    td = T(1)
                    ' Rest-day pay takes whatever budget the doubles and the holiday left, using
                    ' the same cap-or-take rule as the doubles.
                    If td >= misvacas Then
                        mCeCo.Item("EX18").Total = mCeCo.Item("EX18").Total + misvacas
                        mCeCo.Item("18").Exento = mCeCo.Item("18").Exento + misvacas
                        mCeCo.Item("18").Gravado = mCeCo.Item("18").Total - mCeCo.Item("18").Exento
                        misvacas = 0
                    Else
                        mCeCo.Item("EX18").Total = mCeCo.Item("EX18").Total + T(1)
                        mCeCo.Item("18").Exento = mCeCo.Item("18").Exento + T(1)
                        mCeCo.Item("18").Gravado = mCeCo.Item("18").Total - mCeCo.Item("18").Exento
                        misvacas -= T(1)
                        misvacas = IIf(misvacas <= 0, 0, misvacas)
                    End If

                    'HORAS EXTRAS FIJAS
                    T = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mc.HorasExtra_fijas, 0, a, PGR1)
                    mCeCo.Item("10C").Cap1 = mCeCo.Item("10C").Cap1 + mc.HorasExtra_fijas
                    mCeCo.Item("10C").Total = mCeCo.Item("10C").Total + T(0)
                    mCeCo.Item("EX10").Total = mCeCo.Item("EX10").Total + T(1)
                    mCeCo.Item("10C").Exento = mCeCo.Item("10C").Exento + T(1)
                    mCeCo.Item("10C").Gravado = mCeCo.Item("10C").Total - mCeCo.Item("10C").Exento
                    PGR1 = PGR1 + T(3)
                    ' Remembered so that the next entry of the same week keeps PGR1 instead of
                    ' resetting it.
                    mPRIMERS = mc.Semana
                End If
            Next
            ' EX10, EX17 and EX18 are each added to "EXEN" once, after every week has been
            ' processed.
            mCeCo.Item("EXEN").Total = mCeCo.Item("EXEN").Total + mCeCo.Item("EX10").Total
            mCeCo.Item("EXEN").Total = mCeCo.Item("EXEN").Total + mCeCo.Item("EX17").Total
            mCeCo.Item("EXEN").Total = mCeCo.Item("EXEN").Total + mCeCo.Item("EX18").Total
        Catch q As Exception
            ' Errors are shown to the user and swallowed; concepts keep whatever was written
            ' before the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double-time hours at an hourly rate of SueldoDiario / 8, doubled. Returns a
    ''' five-element array: T(0) pay, T(1) exempt, T(2) taxable and T(3) accumulated exempt, while
    ''' T(4) stays 0. With Horas of 0 or less every element is 0. On an exception the message box is
    ''' shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Try


            Dim T(4) As Double
            Dim SM, nSM As Double
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTr As CLS_TRABAJADORc

            mTr = mTRABAJADOR
            If Horas > 0 Then

                SM = GetSalarioMinimo_(mTr, mT)
                ' Cap multiplier is 10 for a Categoria starting with "Q", else 5, so the cap is SM
                ' * nSM.
                nSM = IIf(Mid(mT.Categoria, 1, 1) = "Q", 10, 5)

                'cargamos el arreglo
                T(0) = ((mTr.SueldoDiario / 8) * 2) * Horas
                ' There are three cases. A worker earning at most the minimum wage has all of T(0)
                ' exempt; otherwise half is exempt up to the cap and the rest is taxable. With
                ' SueldoDiario 400, SM 200, nSM 5 and 9 hours, T(0) = 50 * 2 * 9 = 900, and half
                ' (450) is under the 1000 cap, so 450 is exempt and 450 taxable.
                If mTr.SueldoDiario <= SM Then
                    T(1) = T(0)
                    T(3) = T(0)

                ElseIf (T(0) / 2) <= (SM * nSM) Then
                    T(1) = T(0) / 2
                    T(2) = T(0) / 2
                    T(3) = T(0) / 2

                Else
                    T(1) = (SM * nSM)
                    T(2) = T(0) - (SM * nSM)
                    T(3) = (SM * nSM)
                End If


                'mapeo del acumulado de exentos
                If AcumEx + T(3) > SM * nSM Then
                    T(1) = (SM * nSM) - AcumEx
                    If T(1) < 0 Then T(1) = 0
                    T(3) = (SM * nSM)
                Else
                    T(3) = AcumEx + T(3)
                End If
            End If

            SUB_HORAS_EXTRAS_DOBLES_P_ = T
        Catch q As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple-time hours at SueldoDiario / 8 times 3 per hour, so a daily wage of 400 and 2
    ''' hours gives 300. Both T(0) and T(2) hold the amount and T(1) stays 0, so nothing is exempt.
    ''' The array has four elements.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try


            Dim T(3) As Double
            Dim mTr As CLS_TRABAJADORc

            mTr = mTRABAJADOR
            If Horas > 0 Then
                'cargamos el arreglo
                T(0) = ((mTr.SueldoDiario / 8) * 3) * Horas
                T(2) = T(0)
                T(2) = T(0)
            End If

            SUB_HORAS_EXTRAS_TRIPLES_01_ = T
        Catch q As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & q.Message)
        End Try

    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Try


            Dim T(4) As Double
            Dim SM, nSM As Double
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTr As CLS_TRABAJADORc

            mTr = mTRABAJADOR
            If Dias > 0 Then

                'cargamos tabla de veces para exentos
                SM = GetSalarioMinimo_(mTr, mT)
                ' nExentos is replaced by Dias rounded up to a whole day: 1.5 gives 2, and 2 stays
                ' 2. The cap then grows by SM * 5 per day, so SM 200 and 1.5 days give a cap of
                ' 2000.
                nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                nSM = SM * 5 * nExentos



                'cargamos el arreglo
                T(0) = (mTr.SueldoDiario * 2) * Dias
                If mTr.SueldoDiario <= SM Then
                    T(1) = T(0)
                    T(3) = T(0)

                ElseIf (T(0) / 2) <= nSM Then
                    T(1) = T(0) / 2
                    T(2) = T(0) / 2
                    T(3) = T(0) / 2

                Else
                    T(1) = nSM
                    T(2) = T(0) - nSM
                    T(3) = nSM
                End If


                'mapeo del acumulado de exentos
                If AcumEx + T(3) > nSM Then
                    T(1) = nSM - AcumEx
                    If T(1) < 0 Then T(1) = 0
                    T(3) = nSM
                Else
                    T(3) = AcumEx + T(3)
                End If
            End If

            SUB_FESTIVO_ = T
        Catch q As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as SUB_FESTIVO_, except that nExentos is used as passed instead of being
    ''' derived from Dias; p_10 passes its record count. A zero nExentos gives a zero cap, and then
    ''' the accumulation step leaves T(1) at 0, even for workers at or below the minimum wage.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Try


            Dim T(4) As Double
            Dim SM, nSM As Double
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTr As CLS_TRABAJADORc

            mTr = mTRABAJADOR
            If Dias > 0 Then

                'cargamos tabla de veces para exentos
                SM = GetSalarioMinimo_(mTr, mT)
                nSM = SM * 5 * nExentos

                'cargamos el arreglo
                T(0) = (mTr.SueldoDiario * 2) * Dias
                If mTr.SueldoDiario <= SM Then
                    T(1) = T(0)
                    T(3) = T(0)

                ElseIf (T(0) / 2) <= nSM Then
                    T(1) = T(0) / 2
                    T(2) = T(0) / 2
                    T(3) = T(0) / 2

                Else
                    T(1) = nSM
                    T(2) = T(0) - nSM
                    T(3) = nSM
                End If


                'mapeo del acumulado de exentos
                If AcumEx + T(3) > nSM Then
                    T(1) = nSM - AcumEx
                    If T(1) < 0 Then T(1) = 0
                    T(3) = nSM
                Else
                    T(3) = AcumEx + T(3)
                End If
            End If

            SUB_DESCANSO_ = T
        Catch q As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed overtime at SueldoDiario / 7, doubled, per hour, with a flat cap of SM * 5
    ''' regardless of Categoria. With a daily wage of 350, SM 200 and 4 hours, T(0) = 50 * 2 * 4 =
    ''' 400, and half (200) is exempt under the 1000 cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Try


            Dim T(4) As Double
            Dim SM, nSM As Double
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTr As CLS_TRABAJADORc

            mTr = mTRABAJADOR
            If Horas > 0 Then


                SM = GetSalarioMinimo_(mTr, mT)
                nSM = SM * 5
                'cargamos el arreglo
                T(0) = ((mTr.SueldoDiario / 7) * 2) * Horas
                If mTr.SueldoDiario <= SM Then
                    T(1) = T(0)
                    T(3) = T(0)

                ElseIf (T(0) / 2) <= nSM Then
                    T(1) = T(0) / 2
                    T(2) = T(0) / 2
                    T(3) = T(0) / 2

                Else
                    T(1) = nSM
                    T(2) = T(0) - nSM
                    T(3) = nSM
                End If


                'mapeo del acumulado de exentos
                If AcumEx + T(3) > nSM Then
                    T(1) = nSM - AcumEx
                    If T(1) < 0 Then T(1) = 0
                    T(3) = nSM
                Else
                    T(3) = AcumEx + T(3)
                End If
            End If

            SUB_HORAS_EXTRAS_FIJAS_P_ = T
        Catch q As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts are fully taxable. With Capturado set, Cap1 takes priority and is multiplied
    ''' by twice SueldoDiario (Cap1 3 and a daily wage of 400 give 2400); otherwise Cap2 is taken as
    ''' a ready amount. Without Capturado only Cap1 is used.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCeCo As CLS_COLLECTION_CONCEPTOS
            mCeCo = mCONCEPTOS
            'TURNOS DOBLES
            If mCeCo.Item("15").Capturado Then
                If Not mCeCo.Item("15").Cap1 = 0 Then
                    mCeCo.Item("15").Total = mCeCo.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf Not mCeCo.Item("15").Cap2 = 0 Then
                    mCeCo.Item("15").Total = mCeCo.Item("15").Cap2
                Else
                    mCeCo.Item("15").Total = 0
                End If
            Else
                mCeCo.Item("15").Total = mCeCo.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            mCeCo.Item("15").Exento = 0
            mCeCo.Item("15").Gravado = mCeCo.Item("15").Total - mCeCo.Item("15").Exento
        Catch q As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & q.Message)
        End Try

    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FESTIVO TRABAJADO
        Try

            Dim mCeCo As CLS_COLLECTION_CONCEPTOS
            Dim mTr As CLS_TRABAJADORc
            Dim mT As CLS_PERIODO
            Dim mSalarioMinimo As Double
            mTr = mTRABAJADOR
            mCeCo = mCONCEPTOS
            mT = mPERIODO
            mSalarioMinimo = GetSalarioMinimo_(mTr, mT)
            ' Total is Cap1 times twice SueldoDiario plus Cap2 as a flat amount, and the whole
            ' total is added to the "PGR1" concept.
            mCeCo.Item("17").Total = ((mCeCo.Item("17").Cap1 * mTr.SueldoDiario) * 2) + mCeCo.Item("17").Cap2
            mCeCo.Item("PGR1").Total = mCeCo.Item("PGR1").Total + mCeCo.Item("17").Total
            mCeCo.Item("17").Exento = 0
            ' Exempt is half the total, capped at 5 minimum wages when Cap1 is below 2 and at 10
            ' otherwise. With Cap1 1, a daily wage of 400 and SM 200, the total is 800 and half
            ' (400) is under 1000, so 400 is exempt and 400 taxable.
            If mCeCo.Item("17").Cap1 < 2 Then
                If mCeCo.Item("17").Total / 2 > (mSalarioMinimo * 5) Then
                    mCeCo.Item("17").Exento = mSalarioMinimo * 5
                Else
                    mCeCo.Item("17").Exento = mCeCo.Item("17").Total / 2
                End If
            Else
                If mCeCo.Item("17").Total / 2 > (mSalarioMinimo * 10) Then
                    mCeCo.Item("17").Exento = mSalarioMinimo * 10
                Else
                    mCeCo.Item("17").Exento = mCeCo.Item("17").Total / 2
                End If
            End If
            ' EX17 is overwritten, not added to, and is not added to "EXEN" here.
            mCeCo.Item("EX17").Total = mCeCo.Item("17").Exento
            mCeCo.Item("17").Gravado = mCeCo.Item("17").Total - mCeCo.Item("17").Exento
        Catch q As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & q.Message)
        End Try
    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSO TRABAJADO
        Try

            Dim mCeCo As CLS_COLLECTION_CONCEPTOS
            Dim mTr As CLS_TRABAJADORc
            Dim mT As CLS_PERIODO
            Dim mSalarioMinimo As Double
            mTr = mTRABAJADOR
            mCeCo = mCONCEPTOS
            mT = mPERIODO
            mSalarioMinimo = GetSalarioMinimo_(mTr, mT)
            ' Without Capturado the existing Total of "18" is kept and only the exempt split is
            ' recomputed.
            If mCeCo.Item("18").Capturado Then
                If Not mCeCo.Item("18").Cap1 = 0 Then
                    mCeCo.Item("18").Total = (mCeCo.Item("18").Cap1 * mTr.SueldoDiario) * 2
                ElseIf Not mCeCo.Item("18").Cap2 = 0 Then
                    mCeCo.Item("18").Total = mCeCo.Item("18").Cap2
                Else
                    mCeCo.Item("18").Total = 0
                End If
            End If
            mCeCo.Item("18").Exento = 0
            ' Same half-capped-at-5-or-10-minimum-wages rule as p_17; unlike p_17, nothing goes to
            ' the "PGR1" concept.
            If mCeCo.Item("18").Cap1 < 2 Then
                If mCeCo.Item("18").Total / 2 > (mSalarioMinimo * 5) Then
                    mCeCo.Item("18").Exento = (mSalarioMinimo * 5)
                Else
                    mCeCo.Item("18").Exento = mCeCo.Item("18").Total / 2
                End If
            Else
                'CONTROL DE EXENTOS
                If mCeCo.Item("18").Total / 2 > (mSalarioMinimo * 10) Then
                    mCeCo.Item("18").Exento = (mSalarioMinimo * 10)
                Else
                    mCeCo.Item("18").Exento = mCeCo.Item("18").Total / 2
                End If
            End If
            mCeCo.Item("EX18").Total = mCeCo.Item("18").Exento
            mCeCo.Item("18").Gravado = mCeCo.Item("18").Total - mCeCo.Item("18").Exento
        Catch q As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & q.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays only when DVIG minus DAUS is nonzero and some capture exists. Cap3 takes priority over
    ''' Cap2, which takes priority over Cap1. The exempt cap is sm times Cap2 in the Cap3 and Cap2
    ''' cases, or sm times Cap1 in the Cap1 case, and any excess is taxable and added to the "PGR1"
    ''' concept.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PGR1, T, sm As Double
            Dim mT As CLS_PERIODO
            Dim mCeCo As CLS_COLLECTION_CONCEPTOS
            Dim mTr As CLS_TRABAJADORc
            'PRIMA DOMINICAL
            mTr = mTRABAJADOR
            mT = mPERIODO
            mCeCo = mCONCEPTOS

            PGR1 = mCeCo.Item("DVIG").Total - mCeCo.Item("DAUS").Total 'en lugar de asistencia contamos los dias 
            If Not PGR1 = 0 Then
                If (Not mCeCo.Item("19").Cap1 = 0 Or Not mCeCo.Item("19").Cap2 = 0 Or Not mCeCo.Item("19").Cap3 = 0) Or mCeCo.Item("19").Capturado Then

                    'debe validarse si el concepto es por dia completo o por valor 1 nada mas
                    If Not mCeCo.Item("19").Cap3 = 0 Then
                        ' Cap3 replaces the PrimaDominical factor. With Cap2 2, a daily wage of
                        ' 400 and Cap3 0.5 the total is 400, which equals the cap 2 * 200 when sm
                        ' is 200, so all of it is exempt.
                        mCeCo.Item("19").Total = mCeCo.Item("19").Cap2 * mTr.SueldoDiario * mCeCo.Item("19").Cap3
                        sm = GetSalarioMinimo_(mTr, mT)
                        If mCeCo.Item("19").Total > mCeCo.Item("19").Cap2 * sm Then
                            mCeCo.Item("EX19").Total = mCeCo.Item("19").Cap2 * sm
                            mCeCo.Item("PGR1").Total = mCeCo.Item("PGR1").Total + (mCeCo.Item("19").Total - mCeCo.Item("19").Cap2 * sm)
                            mCeCo.Item("19").Exento = mCeCo.Item("19").Cap2 * sm
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        Else
                            mCeCo.Item("EX19").Total = mCeCo.Item("19").Total
                            mCeCo.Item("19").Exento = mCeCo.Item("19").Total
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        End If

                    ElseIf (Not mCeCo.Item("19").Cap2 = 0) Then
                        ' Cap2 is priced with the configured gPARAMS02.PrimaDominical factor.
                        mCeCo.Item("19").Total = mCeCo.Item("19").Cap2 * mTr.SueldoDiario * gPARAMS02.PrimaDominical
                        sm = GetSalarioMinimo_(mTr, mT)
                        If mCeCo.Item("19").Total > sm * mCeCo.Item("19").Cap2 Then
                            mCeCo.Item("EX19").Total = sm * mCeCo.Item("19").Cap2
                            mCeCo.Item("PGR1").Total = mCeCo.Item("PGR1").Total + (mCeCo.Item("19").Total - (sm * mCeCo.Item("19").Cap2))
                            mCeCo.Item("19").Exento = sm * mCeCo.Item("19").Cap2
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        Else
                            mCeCo.Item("EX19").Total = mCeCo.Item("19").Total
                            mCeCo.Item("19").Exento = mCeCo.Item("19").Total
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        End If

                    ElseIf Not mCeCo.Item("19").Cap1 = 0 Then
                        ' Exclusion lists are matched as ",value," substrings, so a list needs a
                        ' comma before its first entry and after its last entry for those entries
                        ' to match. Leaving here also skips the EXEN update below.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' Workers with "DOMINGO" as either rest day get no premium.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                        ' With Cap1 2, a daily wage of 400 and a PrimaDominical factor of 0.25,
                        ' the total is 200, below the cap of 2 * sm, so all of it is exempt.
                        mCeCo.Item("19").Total = mCeCo.Item("19").Cap1 * mTr.SueldoDiario * gPARAMS02.PrimaDominical
                        sm = GetSalarioMinimo_(mTr, mT)
                        If mCeCo.Item("19").Total > sm * mCeCo.Item("19").Cap1 Then
                            mCeCo.Item("EX19").Total = sm * mCeCo.Item("19").Cap1
                            mCeCo.Item("PGR1").Total = mCeCo.Item("PGR1").Total + (mCeCo.Item("19").Total - (sm * mCeCo.Item("19").Cap1))
                            mCeCo.Item("19").Exento = sm * mCeCo.Item("19").Cap1
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        Else
                            mCeCo.Item("EX19").Total = mCeCo.Item("19").Total
                            mCeCo.Item("19").Exento = mCeCo.Item("19").Total
                            mCeCo.Item("19").Gravado = mCeCo.Item("19").Total - mCeCo.Item("19").Exento
                        End If
                    End If
                End If
            End If

            ' Runs even when no branch above set EX19, adding whatever EX19 already holds.
            mCeCo.Item("EXEN").Total = mCeCo.Item("EXEN").Total + mCeCo.Item("EX19").Total
        Catch q As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & q.Message)
        End Try

    End Function


#End Region

End Class
