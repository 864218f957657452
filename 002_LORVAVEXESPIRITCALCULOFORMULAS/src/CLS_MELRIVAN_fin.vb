' Computes the overtime, holiday and rest-day work pay of an employment settlement, along with the
' retirement gratification, indemnity and seniority-premium concepts. It also runs the whole
' settlement calculation in a fixed order. Every concept method reads and writes the
' Cap1/Cap2/Total/Exento/Gravado fields of items in one shared concept collection, keyed by codes
' such as "10", "EX10", "PGR1" and "EXEN", so each step sees what earlier steps wrote. The private
' helpers return an array whose index 0 is the gross amount, index 1 the exempt part and index 2
' the taxable part. Errors are shown in a message box and not rethrown, so a failing step leaves
' whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement variant of CLS_MELRIVAN, with its own overtime split and the retirement-related
''' concepts.
''' </summary>
Public Class CLS_MELRIVAN_fin
    Inherits CLS_MELRIVAN

#Region " Sub PercepcionXConcepto "
    ''' <summary>
    ''' Declared without a return type and never assigns a result, so callers use it only for its
    ''' effects on mCONCEPTOS. A captured amount in "10" Cap1 wins outright. Otherwise the time
    ''' records are summed and the overtime hours are split at 18 into double and triple pay,
    ''' followed by holiday and rest-day pay. Each exempt part goes into an EX item, each taxable
    ''' part into PGR1, and finally EX10, EX17 and EX18 are added to EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time records the method returns before the reset below, so concept totals keep
        ' whatever values they already had.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mCONCEPTOS
                ' Only these four totals are cleared here. 17, 18, EX17, EX18, PGR1 and EXEN are
                ' not cleared, and the steps below add onto their current values with +=.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                ' A non-zero Cap1 on "10" is taken as a captured overtime amount and copied to
                ' Total. No hours are computed on this path, and only the EXEN sum at the end
                ' still runs.
                If .Item("10").Cap1 <> 0 Then
                    .Item("10").Total = .Item("10").Cap1
                Else
                    ' Accumulator for all time records. Its counts are sums, and ClavePeriodo and
                    ' Semana end up holding the values of the last record.
                    Dim oTiempos As New CLS_TIEMPoEXTRA
                    ' Keeps the first record from counting as a week change, because
                    ' oTiempos.Semana starts unset.
                    Dim bPrimero As Boolean = True

                    For Each oTemp As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With oTiempos
                            .DescansoActuales += oTemp.DescansoActuales
                            .DescansoAnteriores += oTemp.DescansoAnteriores
                            .DescansoTotal += oTemp.DescansoTotal
                            ' Holiday counts are summed over all time records, like the rest-day
                            ' and overtime counts.
                            .FestivoActual += oTemp.FestivoActual
                            .FestivoAnteriores += oTemp.FestivoAnteriores
                            .FestivoTotal += oTemp.FestivoTotal
                            .HorasExtraActuales += oTemp.HorasExtraActuales
                            .HorasExtraAnteriores += oTemp.HorasExtraAnteriores
                            .HorasExtraTotales += oTemp.HorasExtraTotales
                            .ClavePeriodo = oTemp.ClavePeriodo
                            ' Total is used as a counter here, not an amount. It counts week
                            ' changes between consecutive items; the first item does not count.
                            .Total += IIf((Not bPrimero) AndAlso oTiempos.Semana <> oTemp.Semana, 1, 0)
                            .Semana = oTemp.Semana
                            bPrimero = False
                        End With
                    Next

                    Dim Tope As Integer
                    Dim limit As Double
                    Dim Multiplo As Double

                    Dim dblResult() As Double
                    Dim dblResultT() As Double
                    Dim dblResultF(3) As Double
                    Dim dblResultD() As Double
                    Dim dblExen1 As Double
                    Dim dblExen2 As Double
                    Dim dblExenT0 As Double
                    Dim dblExenT1 As Double
                    Dim dblExenT2 As Double

                    Dim dblExen0 As Double = 0

                    ' Overtime hours up to Tope are paid double and hours beyond it are paid
                    ' triple. For example, 22 hours gives 18 double hours and 4 triple hours.
                    Tope = 18
                    ' Multiplo becomes 2 when the records changed week at least once (weeks 5, 5,
                    ' 6 give a count of 1) and 1 otherwise. It is passed to the helpers as
                    ' nExentos, which scales the exempt cap SalMin*5*nExentos.
                    Multiplo = IIf(oTiempos.Total > 0, 2, 1)

                    ' The week-change count has been used up by Multiplo, so Total is cleared
                    ' before the aggregate is used further.
                    oTiempos.Total = 0
                    ' The IsSemanaTrunca value of the aggregated object picks the count set. The
                    ' first branch uses the current-period counts (Actuales) and posts
                    ' Exento/Gravado. The second uses the previous-period counts (Anteriores).
                    If Not oTiempos.IsSemanaTrunca Then
                        ' Example with SueldoDiario 400 and 22 hours: 18 double hours give
                        ' 400/8*2*18 = 1800, and the remaining 4 triple hours give 400/8*3*4 =
                        ' 600.
                        If oTiempos.HorasExtraActuales > Tope Then
                            limit = Tope

                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, 0, Multiplo)

                            ' Cap1 accumulates the number of double hours paid, so the concept
                            ' records the quantity as well as the amount.
                            .Item("10").Cap1 += limit

                            .Item("10").Total += (dblResult(0))
                            .Item("EX10").Total += (dblResult(1))
                            .Item("PGR1").Total += (dblResult(2))

                            .Item("10").Exento += dblResult(1)
                            ' Gravado is always derived as Total minus the accumulated Exento, so
                            ' it stays consistent after each addition.
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' The hours above Tope become the triple-hour count unless a Cap1 has
                            ' been captured on "11".
                            limit = oTiempos.HorasExtraActuales - Tope

                            ' A captured Cap1 on "11" replaces the computed excess. It is then
                            ' written back into Cap1 below, so the count used is the count shown.
                            If .Item("11").Cap1 <> 0 Then
                                limit = .Item("11").Cap1
                            End If

                            ' Triple hours come back entirely taxable, with index 1 at zero. That
                            ' is why only indexes 0 and 2 are posted and "11" Exento is forced to
                            ' 0.
                            dblResultT = SUB_HORAS_EXTRAS_TRIPLES_01_FIN_(mTRABAJADOR, limit)

                            .Item("11").Cap1 = limit

                            .Item("11").Total += (dblResultT(0))
                            .Item("PGR1").Total += (dblResultT(2))

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else
                            ' Within Tope every hour is paid double. Triple hours are paid here
                            ' only when a count has been captured in "11" Cap1.
                            limit = oTiempos.HorasExtraActuales
                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, 0, Multiplo)


                            .Item("10").Cap1 += limit


                            .Item("10").Total += (dblResult(0))
                            .Item("EX10").Total += (dblResult(1))
                            .Item("PGR1").Total += (dblResult(2))

                            .Item("10").Exento += dblResult(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            If .Item("11").Cap1 <> 0 Then
                                limit = .Item("11").Cap1
                                dblResultT = SUB_HORAS_EXTRAS_TRIPLES_01_FIN_(mTRABAJADOR, limit)

                                .Item("11").Total += (dblResultT(0))
                                .Item("PGR1").Total += (dblResultT(2))

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        ' Holiday concept "17" has three paths. A Cap1 amount is copied as the
                        ' total. A Cap2 amount is used as the total but the exempt split is still
                        ' computed from the holiday days. Otherwise the amount is computed from
                        ' the days.
                        If .Item("17").Cap1 <> 0 Then
                            .Item("17").Total = .Item("17").Cap1
                        Else
                            If .Item("17").Cap2 <> 0 Then
                                limit = oTiempos.FestivoActual
                                ' dblResult(1), the exempt part of the double hours, is passed as
                                ' MontoAnterior. SUB_FESTIVO_FIN_ replaces the Multiplo passed as
                                ' nExentos with the day count rounded up.
                                dblResultF = SUB_FESTIVO_FIN_(mTRABAJADOR, mPERIODO, limit, dblResult(1), Multiplo)

                                ' Total is overwritten with the captured Cap2, while the exempt
                                ' and taxable parts computed from the days are still added below.
                                .Item("17").Total = .Item("17").Cap2

                                .Item("EX17").Total += dblResultF(1)
                                .Item("PGR1").Total += dblResultF(2)
                                .Item("17").Exento += dblResultF(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else 'Creo q no se ocupa
                                limit = oTiempos.FestivoActual

                                dblResultF = SUB_FESTIVO_FIN_(mTRABAJADOR, mPERIODO, limit, dblResult(1), Multiplo)

                                ' Cap1 accumulates the holiday days, mirroring how "10" records
                                ' its hours.
                                .Item("17").Cap1 += limit

                                .Item("17").Total += dblResultF(0)
                                .Item("EX17").Total += dblResultF(1)
                                .Item("PGR1").Total += dblResultF(2)
                                .Item("17").Exento += dblResultF(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If

                        ' Rest-day work uses the current-period rest-day count and the same exempt
                        ' and taxable posting as overtime and holidays.
                        limit = oTiempos.DescansoActuales
                        ' dblResultF is declared with four zeroed elements, so dblResultF(1) here
                        ' reads 0 when the holiday branch took the captured Cap1 path and never
                        ' called SUB_FESTIVO_FIN_.
                        dblResultD = SUB_DESCANSO_FIN_(mTRABAJADOR, mPERIODO, limit, dblResult(1) + dblResultF(1), Multiplo)

                        .Item("18").Cap1 += limit

                        .Item("18").Total += dblResultD(0)
                        .Item("EX18").Total += dblResultD(1)
                        .Item("PGR1").Total += dblResultD(2)
                        .Item("18").Exento += dblResultD(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'Horas Anteriores
                        If oTiempos.HorasExtraAnteriores > Tope Then
                            limit = Tope
                            ' The helper is called twice with the same hours. The first call's
                            ' results are saved in dblExen0..2, and its exempt part is passed as
                            ' the fourth argument of the second call. Only the second call's
                            ' results are added to the concepts.
                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, 0, Multiplo)
                            dblExen0 = dblResult(0)
                            dblExen1 = dblResult(1)
                            dblExen2 = dblResult(2)
                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, dblExen1, Multiplo)

                            ' On this branch the amounts go to Total, EX10 and PGR1 only. "10"
                            ' Exento and Gravado are not updated here.
                            .Item("10").Cap1 += limit
                            .Item("10").Total += (dblResult(0))
                            .Item("EX10").Total += (dblResult(1))
                            .Item("PGR1").Total += (dblResult(2))

                            ' The triple-hour result for the hours above Tope is kept in the
                            ' dblExenT variables. No concept item is changed from it on this
                            ' branch.
                            limit = oTiempos.HorasExtraAnteriores - Tope
                            dblResultT = SUB_HORAS_EXTRAS_TRIPLES_01_FIN_(mTRABAJADOR, limit)
                            dblExenT0 = dblResultT(0)
                            dblExenT1 = dblResultT(1)
                            dblExenT2 = dblResultT(2)
                        Else
                            limit = oTiempos.HorasExtraAnteriores
                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, 0, Multiplo)
                            dblExen0 = dblResult(0)
                            dblExen1 = dblResult(1)
                            dblExen2 = dblResult(2)
                            dblResult = SUB_HORAS_EXTRAS_DOBLES_P_FIN_(mTRABAJADOR, mPERIODO, limit, dblExen1, Multiplo)

                            .Item("10").Cap1 += limit
                            .Item("10").Total += (dblResult(0))
                            .Item("EX10").Total += (dblResult(1))
                            .Item("PGR1").Total += (dblResult(2))
                        End If

                        'Festivo Anterior
                        If .Item("17").Cap2 <> 0 Then
                            ' A captured Cap2 becomes the holiday total directly. No exempt or
                            ' taxable amounts are added on this path, so dblResultF keeps its
                            ' zeros.
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            limit = oTiempos.FestivoAnteriores
                            dblResultF = SUB_FESTIVO_FIN_(mTRABAJADOR, mPERIODO, limit, dblResult(1), Multiplo)
                            dblExen0 = dblResultF(0)
                            dblExen1 = dblResultF(1)
                            dblExen2 = dblResultF(2)
                            ' The repeat call passes the first call's gross amount (dblExen0) as
                            ' the fourth argument. Only the repeat result is posted.
                            dblResultF = SUB_FESTIVO_FIN_(mTRABAJADOR, mPERIODO, limit, dblExen0, Multiplo)


                            .Item("17").Cap1 += limit
                            .Item("17").Total += dblResultF(0)
                            .Item("EX17").Total += dblResultF(1)
                            .Item("PGR1").Total += dblResultF(2)
                        End If

                        'Descanso
                        limit = oTiempos.DescansoAnteriores
                        ' The previous-period rest days follow the same two-call pattern. The
                        ' second call receives the first call's gross amount, dblExen0.
                        dblResultD = SUB_DESCANSO_FIN_(mTRABAJADOR, mPERIODO, limit, dblResult(1) + dblResultF(1), Multiplo)
                        dblExen0 = dblResultD(0)
                        dblExen1 = dblResultD(1)
                        dblExen2 = dblResultD(2)
                        dblResultD = SUB_DESCANSO_FIN_(mTRABAJADOR, mPERIODO, limit, dblExen0, Multiplo)

                        .Item("18").Cap1 += limit
                        .Item("18").Total += dblResultD(0)
                        .Item("EX18").Total += dblResultD(1)
                        .Item("PGR1").Total += dblResultD(2)
                    End If
                End If

                ' EXEN adds the three exempt totals on every path, including the captured-amount
                ' path. For example, EX10 900, EX17 0 and EX18 300 add 1200.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch ex As Exception
            ' The message names p_10_HORAS_EXTRAS_(). Anything posted to the concepts before the
            ' exception stays in place.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " SUBs "

#Region "DESCANSO_EVENTUAL"
    ''' <summary>
    ''' Rest-day pay is twice SueldoDiario per day. A daily wage at or below the minimum wage makes
    ''' the whole amount exempt. Otherwise half is exempt up to SalMin*5*nExentos and the rest is
    ''' taxable. Example with wage 400, SalMin 200, nExentos 1: 2 days give 1600, of which 800 is
    ''' exempt and 800 taxable. 4 days give 3200, of which 1000 is exempt and 2200 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
        ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalMin As Double
        Dim MontoExento2 As Double
        Dim Conceptos(3) As Double

        Try
            With mTRABAJADOR
                Dim mPeriodot As CLS_PERIODO = mPERIODO
                ' Zero or negative days return four zeros without looking up the minimum wage.
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoExento2 = SalMin * 5 * nExentos

                    Conceptos(0) = .SueldoDiario * 2 * Dias




                    ' When the whole amount is exempt, index 2 stays 0, so exempt plus taxable
                    ' still equals the gross amount.
                    If .SueldoDiario <= SalMin Then
                        Conceptos(1) = Conceptos(0)
                    Else
                        If Conceptos(0) / 2 <= MontoExento2 Then
                            Conceptos(1) = Conceptos(0) / 2
                            Conceptos(2) = Conceptos(0) / 2
                        Else
                            Conceptos(1) = MontoExento2
                            Conceptos(2) = Conceptos(0) - MontoExento2
                        End If
                    End If

                End If

            End With

            Return Conceptos
        Catch ex As Exception
            ' After the message box the function falls through the Try block and returns Nothing
            ' instead of an array.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "FESTIVO"
    ''' <summary>
    ''' Uses the same arithmetic as the rest-day helper, but the caller's nExentos is replaced by
    ''' the number of days rounded up. The exempt cap therefore grows by SalMin*5 for each day or
    ''' part of a day.
    ''' </summary>
    Private Function SUB_FESTIVO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
    ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalMin As Double
        Dim MontoExento2 As Double
        Dim Conceptos(3) As Double

        Try
            With mTRABAJADOR
                Dim mPeriodot As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Fractional days round up. For example, 2.5 days truncate to 2, the fraction
                    ' is above 0, so nExentos becomes 3. Exactly 2.0 days stays 2.
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    MontoExento2 = SalMin * 5 * nExentos

                    Conceptos(0) = .SueldoDiario * 2 * Dias




                    If .SueldoDiario <= SalMin Then
                        Conceptos(1) = Conceptos(0)
                    Else
                        If Conceptos(0) / 2 <= MontoExento2 Then
                            Conceptos(1) = Conceptos(0) / 2
                            Conceptos(2) = Conceptos(0) / 2
                        Else
                            Conceptos(1) = MontoExento2
                            Conceptos(2) = Conceptos(0) - MontoExento2
                        End If
                    End If

                End If

            End With

            Return Conceptos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " HRS EXTRAS DOBLES "
    ''' <summary>
    ''' The hourly rate is SueldoDiario/8, and each double hour pays twice that rate. Example with
    ''' wage 400, 18 hours, SalMin 200, nExentos 1: the gross is 1800 and half (900) is under the
    ''' 1000 cap, so 900 is exempt and 900 taxable. Doubling nExentos raises the cap to 2000.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
        ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim SalMin As Double
        Dim MontoExento2 As Double
        Dim Conceptos(3) As Double

        Try
            With mTRABAJADOR
                Dim mPeriodot As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos is an Integer parameter, so the Double Multiplo passed by the
                    ' caller is converted on the call.
                    MontoExento2 = SalMin * 5 * nExentos

                    Conceptos(0) = .SueldoDiario / 8 * 2 * Horas

                    ' A daily wage at or below the minimum wage exempts the whole overtime amount
                    ' and leaves the taxable index at 0.
                    If .SueldoDiario <= SalMin Then
                        Conceptos(1) = Conceptos(0)
                    Else
                        If Conceptos(0) / 2 <= MontoExento2 Then
                            Conceptos(1) = Conceptos(0) / 2
                            Conceptos(2) = Conceptos(0) / 2
                        Else
                            Conceptos(1) = MontoExento2
                            Conceptos(2) = Conceptos(0) - MontoExento2
                        End If
                    End If

                End If

            End With

            Return Conceptos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " HRS EXTRAS TRIPLES "
    ''' <summary>
    ''' Pays triple the hourly rate (SueldoDiario/8) and puts the whole amount in the taxable index.
    ''' Example: 4 hours at a wage of 400 give 600, all taxable, with index 1 left at 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Conceptos(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Conceptos(0) = .SueldoDiario / 8 * 3 * Horas
                    Conceptos(2) = Conceptos(0)
                    Conceptos(2) = Conceptos(0)
                End If

            End With

            Return Conceptos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "Gratificacion por retiro"
    ''' <summary>
    ''' Concept "32". When captured, Cap1 counts days at the daily wage, and otherwise Cap2 or Cap3
    ''' is taken as a direct amount, or 0 if none is set. When not captured, the amount comes from
    ''' the settlement record and Cap1 is set to the equivalent number of days.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim oCon As CLS_CONCEPTO
        Try
            oCon = mCONCEPTOS.Item("32")
            If oCon.Capturado Then
                If oCon.Cap1 <> 0 Then
                    oCon.Total = oCon.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf oCon.Cap2 <> 0 Then
                    oCon.Total = oCon.Cap2
                ElseIf oCon.Cap3 <> 0 Then
                    oCon.Total = oCon.Cap3
                Else
                    oCon.Total = 0
                End If
            Else
                ' Priority is amount, then months, then days. Months count as 30 days each: 3
                ' months at a wage of 400 give Cap1 90 and Total 36000. If all three are zero,
                ' Cap1 and Total are left as they were.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 turns the given amount back into days. For example, 12000 at a wage of
                    ' 400 gives 30.
                    oCon.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    oCon.Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    oCon.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    oCon.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    oCon.Cap1 = mFINIQUITO.IndeminizacionDias
                    oCon.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "32A" follows the same capture-first rules as "32", but draws on the seniority
    ''' amount, months or days of the settlement. Months count as 30 days, and Cap1 always holds the
    ''' day figure.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim oCon As CLS_CONCEPTO
        Try
            oCon = mCONCEPTOS.Item("32A")
            If oCon.Capturado Then
                If oCon.Cap1 <> 0 Then
                    oCon.Total = oCon.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf oCon.Cap2 <> 0 Then
                    oCon.Total = oCon.Cap2
                ElseIf oCon.Cap3 <> 0 Then
                    oCon.Total = oCon.Cap3
                Else
                    oCon.Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    oCon.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    oCon.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    oCon.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    oCon.Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    oCon.Cap1 = mFINIQUITO.AntiguedadDias
                    oCon.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept "33". The daily base is the wage, capped at twice the minimum wage. Example with
    ''' SalMin 200 and wage 500: the base is 400, so PrimaAntiguedad 12 and Antiguedad 3 give
    ''' 400*12*3 = 14400. A captured Cap1 is likewise multiplied by the capped base. Cap2 or Cap3 is
    ''' taken as a direct amount.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
mFINIQUITO As CLS_FINIQUITO)
        Dim oCon As CLS_CONCEPTO
        Dim SalMin As Double
        Try
            oCon = mCONCEPTOS.Item("33")
            ' The minimum wage is looked up before any branch, so it is fetched even when a
            ' captured Cap2 or Cap3 decides the result.
            SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If oCon.Capturado Then
                If oCon.Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SalMin * 2 Then
                        oCon.Total = oCon.Cap1 * (SalMin * 2)
                    Else
                        oCon.Total = oCon.Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf oCon.Cap2 <> 0 Then
                    oCon.Total = oCon.Cap2
                ElseIf oCon.Cap3 <> 0 Then
                    oCon.Total = oCon.Cap3
                Else
                    oCon.Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > SalMin * 2 Then
                    ' Cap1 records the premium days from the settlement, while Total also
                    ' multiplies by the worker's Antiguedad.
                    oCon.Cap1 = mFINIQUITO.PrimaAntiguedad
                    oCon.Total = (SalMin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    oCon.Cap1 = mFINIQUITO.PrimaAntiguedad
                    oCon.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function
#End Region

#Region " PROCESAR CALCULO DE NO "

    ''' <summary>
    ''' Runs the settlement calculation against one shared concept collection, in this order: day
    ''' counts, regular and occasional perceptions, settlement-specific concepts and their
    ''' exemptions, non-taxed perceptions, perception, exempt and taxable totals, balances and
    ''' deductions, tax, payroll deductions, provisions, and finally the perception, deduction and
    ''' check totals. Because every step writes into mCONCEPTOS, moving a step changes which values
    ''' the later steps read.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try


            ' Every step is called on Me, so the methods defined in this class, such as the
            ' settlement overtime and the concepts 32, 32A and 33, are the ones used.
            With Me

#Region "Calculo de días"
                'Calcula los días del periodo
                'Cargar si tiene incapacidades en el periodo
                'incapacidades siempre va al principio de dias
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '--Calcula los Dias de Vacaciones segun la formula establecida
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
#End Region


#Region "Sueldo"
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                '-- Ok
                .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           '-- OK
                .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Settlement overtime receives only the time records. It writes the EX items, EXEN
                ' and PGR1 of the collection, so it sits ahead of the totals block.
                .p_10_HORAS_EXTRAS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10A_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '-- Ok
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            '-- Ok
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           '-- Ok

#End Region
#Region "Percepciones eventuales"
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   '-- Ok
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                   '-- Ok
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) ' <<-- OK
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

#Region "Precepciones Finiquito"
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The concepts 32, 32A and 33 take their figures from mFINIQUITO.
                ' c_EXENTOS_INDEMNIZACION_ follows right after them.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

#Region "Percepciones no gravadas"
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            '-- Ok
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----- FNAPLICAB ESTA LEJOS POR COMODIDAD
                Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

#End Region

#Region "Totales de percepciones"
                ' The perception, exempt and taxable totals are computed after every perception
                ' step and before balances, deductions and tax.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Aplica Saldos y Deducciones
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
#End Region

#Region "ISPT"
                ' The tax steps come after the taxable totals. Both regulation adjustments act
                ' only when their concept was captured.
                .d_51_ISPT_SA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'solo si se capturo el concepto
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'solo si se capturo el concepto
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
#End Region

#Region "Deducciones "
                ' Payroll deductions run after tax. Several of them receive the balances
                ' collection.
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
#End Region

#Region "Provisiones"

                ' Provisions are computed after deductions, from the same concept collection.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

#Region "Percepciones deducciones y cheques"
                ' The perception total runs again here, after tax, deductions and provisions,
                ' immediately before the deduction total and the check amount.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region


            End With

        Catch ex As Exception
            ' Any exception stops the remaining steps. Values already written into mCONCEPTOS stay
            ' as they were.
            MessageBox.Show("CLS_MELRIVAN_fin.ProcesarCalculoFiniquito : " & ex.Message)

        Finally
        End Try
    End Sub


#End Region


End Class
