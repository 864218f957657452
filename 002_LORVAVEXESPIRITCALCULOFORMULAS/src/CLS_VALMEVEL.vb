' Computes payroll concepts for one worker in one period. Each public method reads captured inputs
' (Capturado, Cap1, Cap2) from a concept collection keyed by string codes and writes Total, Exento
' and Gravado back into the same collection. Every public method also adds into the shared "PGR1"
' entry, and some add into "EXEN" or the "EX10", "EX17" and "EX18" entries, so running a method
' twice on one collection counts its amount twice. p_10_HORAS_EXTRAS_ groups overtime records by
' week, splits hours into double and triple, and calls the private helpers while carrying a
' running exempt figure between them. Exemption caps come from GetSalarioMinimo_ times 5 or 10; on
' an exception a method shows a message box and keeps whatever it had already written.
Imports System.Windows.Forms
Imports Procnasa.EspObjetos
Imports Consoft.DatosConsoft
Imports LORVAVEX.ESPIRIT.CONSOFT.ADMIN
Imports LORVAVEX.ESPIRIT.CONSOFT
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured, Total is Cap1 days at twice the daily wage plus the Cap2
    ''' amount. With Cap1 2, SueldoDiario 300 and Cap2 50 this gives 2 * 600 + 50 = 1250. When it is
    ''' not captured, the Total already in the collection is kept and is still added to PGR1. Exento
    ''' is forced to 0, so Gravado always equals Total.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            COL_CONCEPTOS = mCONCEPTOS
            If COL_CONCEPTOS.Item("08").Capturado Then
                COL_CONCEPTOS.Item("08").Total = (COL_CONCEPTOS.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + COL_CONCEPTOS.Item("08").Cap2)
            End If
            COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("08").Total
            COL_CONCEPTOS.Item("08").Exento = 0
            COL_CONCEPTOS.Item("08").Gravado = COL_CONCEPTOS.Item("08").Total - COL_CONCEPTOS.Item("08").Exento
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)
        End Try
    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without overtime records the method returns before the resets below, so the totals of
        ' 10, EX10 and 11 keep their previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim per As CLS_PERIODO
            per = mPERIODO
            Dim N As Integer
            Dim MontoAnterior As Double
            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            COL_CONCEPTOS = mCONCEPTOS
            ' Only these three totals start from zero. The Total of 17, 18, EX17 and EX18 and
            ' every Cap1 are added to below, so they build on whatever values the collection
            ' already holds.
            COL_CONCEPTOS.Item("10").Total = 0
            COL_CONCEPTOS.Item("EX10").Total = 0
            COL_CONCEPTOS.Item("11").Total = 0

            ' Running exempt amount shared by all weeks and by the double-hour, holiday and
            ' rest-day helpers. It starts at 0 on each call of this method.
            Dim MontoExento As Double = 0

            ' Groups the records by week. N starts at 0 and holds the week of the previous record.
            ' A new week record is made whenever the week changes, and otherwise the existing one
            ' is fetched by its key. Records of one week therefore merge only when they arrive
            ' next to each other.
            Dim Col_1erAgrupamientoHrs As New CLS_TIEMPoEXTRA_COLLECTION
            Dim HE As CLS_TIEMPoEXTRA
            Dim HESemana As CLS_TIEMPoEXTRA
            For Each HE In mCONCEPTOSHrs
                If HE.Semana <> N Then
                    HESemana = New CLS_TIEMPoEXTRA
                    ' The week number as text, the same string the lookup in the Else branch uses
                    ' to find this record again.
                    HESemana.ClaveConcepto = HE.Semana.ToString
                Else
                    HESemana = Col_1erAgrupamientoHrs.Item(HE.Semana.ToString)
                End If
                HESemana.DescansoActuales += HE.DescansoActuales
                HESemana.DescansoAnteriores += HE.DescansoAnteriores
                HESemana.DescansoTotal += HE.DescansoTotal
                HESemana.FestivoActual += HE.FestivoActual
                HESemana.FestivoAnteriores += HE.FestivoAnteriores
                HESemana.FestivoTotal += HE.FestivoTotal
                HESemana.HorasExtraActuales += HE.HorasExtraActuales
                HESemana.HorasExtraAnteriores += HE.HorasExtraAnteriores
                HESemana.HorasExtraTotales += HE.HorasExtraTotales
                HESemana.ClavePeriodo = HE.ClavePeriodo
                HESemana.Semana = HE.Semana
                Col_1erAgrupamientoHrs.Add(HESemana)
                N = HE.Semana
            Next

            For Each HE In Col_1erAgrupamientoHrs
                ' With nExentos 1, the first 9 actual extra hours of each week are paid double and
                ' any hours beyond them are paid triple.
                Dim nExentos As Double = 1
                Dim nExentosHrs As Integer = 9 * nExentos

                ' With 12 actual hours this gives 9 double and 3 triple hours; with 6 hours it
                ' gives 6 double and 0 triple. Only HorasExtraActuales is split; the summed
                ' earlier and total hours are not used for pay here.
                HE.HorasExtraDobles += IIf(HE.HorasExtraActuales >= nExentosHrs, nExentosHrs, HE.HorasExtraActuales)
                HE.HorasExtraTriples += IIf(HE.HorasExtraActuales >= nExentosHrs, HE.HorasExtraActuales - nExentosHrs, 0)

                ' A week flagged IsSemanaTrunca adds nothing to any concept, but its hours still
                ' appear in the grouped collection.
                If Not HE.IsSemanaTrunca Then
                    ' MontoExento carries the exempt figure across every week, and across the
                    ' double-hour, holiday and rest-day calls in that order. Each call
                    ' receives it as AcumEx and returns the new running figure in its index 3.
                    Dim MontosHrsExD() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HE.HorasExtraDobles, 0, nExentos, MontoExento)


                    ' In the double-hour result, index 0 is the full pay and goes to the Total of
                    ' 10. Index 1 is the exempt part and goes to EX10 and Exento. Index 2 is the
                    ' taxable part and goes to PGR1. Gravado is recomputed from the running Total
                    ' and Exento after each week.
                    COL_CONCEPTOS.Item("10").Cap1 += HE.HorasExtraDobles
                    COL_CONCEPTOS.Item("10").Total += MontosHrsExD(0)
                    COL_CONCEPTOS.Item("EX10").Total += MontosHrsExD(1)
                    COL_CONCEPTOS.Item("PGR1").Total += MontosHrsExD(2)
                    COL_CONCEPTOS.Item("10").Exento += MontosHrsExD(1)
                    COL_CONCEPTOS.Item("10").Gravado = COL_CONCEPTOS.Item("10").Total - COL_CONCEPTOS.Item("10").Exento
                    ' The running figure is taken from index 3 only when there were hours. With
                    ' zero hours the helper returns all zeros, and copying its index 3 would reset
                    ' the figure to 0.
                    If HE.HorasExtraDobles > 0 Then MontoExento = MontosHrsExD(3)

                    ' Triple hours are taxable in full. The helper fills only index 0 and index 2,
                    ' so PGR1 gets the whole amount and Exento stays 0.
                    Dim MontosHrsT() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HE.HorasExtraTriples)
                    COL_CONCEPTOS.Item("11").Cap1 += HE.HorasExtraTriples
                    COL_CONCEPTOS.Item("11").Total += MontosHrsT(0)
                    COL_CONCEPTOS.Item("PGR1").Total += MontosHrsT(2)
                    COL_CONCEPTOS.Item("11").Exento = 0
                    COL_CONCEPTOS.Item("11").Gravado = COL_CONCEPTOS.Item("11").Total - COL_CONCEPTOS.Item("11").Exento

                    ' Holiday days use the running exempt figure after the double-hour update, so
                    ' exemption already used by that week's double hours lowers what holidays can
                    ' exempt.
                    Dim Montos09() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HE.FestivoActual, 0, nExentos, MontoExento)
                    COL_CONCEPTOS.Item("17").Cap1 += HE.FestivoActual
                    COL_CONCEPTOS.Item("17").Total += Montos09(0)
                    COL_CONCEPTOS.Item("EX17").Total += Montos09(1)
                    COL_CONCEPTOS.Item("PGR1").Total += Montos09(2)
                    COL_CONCEPTOS.Item("17").Exento += Montos09(1)
                    COL_CONCEPTOS.Item("17").Gravado = COL_CONCEPTOS.Item("17").Total - COL_CONCEPTOS.Item("17").Exento
                    If HE.FestivoActual > 0 Then MontoExento = Montos09(3)

                    ' Rest days come last and see the exempt figure after both double hours and
                    ' holidays have used their share.
                    Dim Montos07() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HE.DescansoActuales, 0, nExentos, MontoExento)
                    COL_CONCEPTOS.Item("18").Cap1 += HE.DescansoActuales
                    COL_CONCEPTOS.Item("18").Total += Montos07(0)
                    COL_CONCEPTOS.Item("EX18").Total += Montos07(1)
                    COL_CONCEPTOS.Item("PGR1").Total += Montos07(2)
                    COL_CONCEPTOS.Item("18").Exento += Montos07(1)
                    COL_CONCEPTOS.Item("18").Gravado = COL_CONCEPTOS.Item("18").Total - COL_CONCEPTOS.Item("18").Exento
                    If HE.DescansoActuales > 0 Then MontoExento = Montos07(3)
                End If
            Next

            ' EX10, EX17 and EX18 are added to EXEN once, after all weeks are done. EX17 and EX18
            ' are not reset by this method, so any value they held before the call is counted in
            ' EXEN as well.
            COL_CONCEPTOS.Item("EXEN").Total += COL_CONCEPTOS.Item("EX10").Total
            COL_CONCEPTOS.Item("EXEN").Total += COL_CONCEPTOS.Item("EX17").Total
            COL_CONCEPTOS.Item("EXEN").Total += COL_CONCEPTOS.Item("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pay is the hourly wage (daily wage / 8) times 3 per hour. With SueldoDiario 400 and 2 hours:
    ''' 50 * 3 * 2 = 300. Index 2 repeats index 0 as the taxable amount, while index 1 and index 3
    ''' stay 0. With 0 hours or fewer, all four entries are 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim MONTOS(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    MONTOS(0) = (.SueldoDiario / 8) * 3 * Horas
                    MONTOS(2) = MONTOS(0)
                    MONTOS(2) = MONTOS(0)
                End If
            End With
            Return MONTOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns an array in which index 0 is the gross pay, index 1 the exempt part, index 2 the
    ''' taxable part and index 3 the new running exempt total. Pay is daily wage / 8 * 2 per hour;
    ''' with SueldoDiario 400 and 5 hours: 50 * 2 * 5 = 500. With 0 hours or fewer, every entry is
    ''' 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Int32, ByVal AcumEx As Double) As Double()
        Dim MONTOS(4) As Double
        Try
            With mTRABAJADOR
                Dim per As CLS_PERIODO
                per = mPERIODO
                If Horas > 0 Then
                    Dim SMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap is 5 minimum wages per exempt unit; with SMG 200 and nExentos 1 it
                    ' is 1000.
                    Dim MontoExento As Double = SMG * 5 * nExentos
                    MONTOS(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' At or below the minimum wage, the whole amount is exempt and index 2 stays
                    ' 0. Above it, half is exempt up to the cap. For 500 of pay, half is 250,
                    ' which is under 1000, so 250 is exempt and 250 taxable. For 3600 of pay, half
                    ' is 1800, so only 1000 is exempt and 2600 is taxable.
                    If .SueldoDiario <= SMG Then
                        MONTOS(1) = MONTOS(0)
                        MONTOS(3) = MONTOS(0)
                    ElseIf MONTOS(0) / 2 <= MontoExento Then
                        MONTOS(1) = MONTOS(0) / 2
                        MONTOS(2) = MONTOS(0) / 2
                        MONTOS(3) = MONTOS(0) / 2
                    Else
                        MONTOS(1) = MontoExento
                        MONTOS(2) = MONTOS(0) - MontoExento
                        MONTOS(3) = MontoExento
                    End If
                    ' The exemption is capped against what earlier calls already exempted.
                    ' With a cap of 500, AcumEx of 400 and 300 exempt here, only 100 stays
                    ' exempt, and never less than 0. Index 2 takes up what is no longer
                    ' exempt; callers take Gravado as Total minus Exento.
                    If AcumEx + MONTOS(3) > MontoExento Then
                        MONTOS(1) = MontoExento - AcumEx
                        If MONTOS(1) < 0 Then MONTOS(1) = 0
                        MONTOS(2) = MONTOS(0) - MONTOS(1)
                        MONTOS(3) = MontoExento
                    Else
                        ' Under the cap, the running total grows by this call's exempt amount.
                        ' With AcumEx 300 and 250 exempt here, index 3 becomes 550.
                        MONTOS(3) = AcumEx + MONTOS(3)
                    End If
                End If
            End With
            Return MONTOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and cap as the double-hour helper, but paid per day at twice the daily wage: with
    ''' SueldoDiario 300 and 1 day, index 0 is 600. With SMG 200 the cap is 1000, so half (300) is
    ''' exempt. In the capped branch, only index 1 and index 3 change and index 2 keeps the split
    ''' from the step above. The caller adds index 2 to PGR1 but takes Gravado as Total minus
    ''' Exento.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim MONTOS(4) As Double
        Try
            With mTRABAJADOR
                Dim per As CLS_PERIODO
                per = mPERIODO
                If Dias > 0 Then
                    Dim SMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim MontoExento As Double = SMG * 5 * nExentos

                    MONTOS(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SMG Then
                        MONTOS(1) = MONTOS(0)
                        MONTOS(3) = MONTOS(0)
                    ElseIf MONTOS(0) / 2 <= MontoExento Then
                        MONTOS(1) = MONTOS(0) / 2
                        MONTOS(2) = MONTOS(0) / 2
                        MONTOS(3) = MONTOS(0) / 2
                    Else
                        MONTOS(1) = MontoExento
                        MONTOS(2) = MONTOS(0) - MontoExento
                        MONTOS(3) = MontoExento
                    End If
                    If AcumEx + MONTOS(3) > MontoExento Then
                        MONTOS(1) = MontoExento - AcumEx
                        If MONTOS(1) < 0 Then MONTOS(1) = 0
                        MONTOS(3) = MontoExento
                    Else
                        MONTOS(3) = AcumEx + MONTOS(3)
                    End If
                End If
            End With
            Return MONTOS
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the rest-day helper, except that the number of exempt units comes from the days
    ''' themselves instead of the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim MONTOS(4) As Double
        Try
            With mTRABAJADOR
                Dim per As CLS_PERIODO
                per = mPERIODO
                If Dias > 0 Then
                    Dim SMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds the days up to a whole number: 1.5 days gives 2, 2 days gives 2, 0.3
                    ' gives 1. So 1.5 days with SMG 200 give a cap of 200 * 5 * 2 = 2000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + Decimal.One, Decimal.Truncate(CDec(Dias)))
                    Dim MontoExento As Double = SMG * 5 * nExentos

                    MONTOS(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SMG Then
                        MONTOS(1) = MONTOS(0)
                        MONTOS(3) = MONTOS(0)
                    ElseIf MONTOS(0) / 2 <= MontoExento Then
                        MONTOS(1) = MONTOS(0) / 2
                        MONTOS(2) = MONTOS(0) / 2
                        MONTOS(3) = MONTOS(0) / 2
                    Else
                        MONTOS(1) = MontoExento
                        MONTOS(2) = MONTOS(0) - MontoExento
                        MONTOS(3) = MontoExento
                    End If
                    If AcumEx + MONTOS(3) > MontoExento Then
                        MONTOS(1) = MontoExento - AcumEx
                        If MONTOS(1) < 0 Then MONTOS(1) = 0
                        MONTOS(3) = MontoExento
                    Else
                        MONTOS(3) = AcumEx + MONTOS(3)
                    End If
                End If
            End With
            Return MONTOS
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken directly as the amount. Otherwise the existing Total is kept.
    ''' Either way the amount is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            COL_CONCEPTOS = mCONCEPTOS
            If COL_CONCEPTOS.Item("10A").Capturado Then
                COL_CONCEPTOS.Item("10A").Total = COL_CONCEPTOS.Item("10A").Cap1
            End If
            COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("10A").Total
            COL_CONCEPTOS.Item("10A").Exento = 0
            COL_CONCEPTOS.Item("10A").Gravado = COL_CONCEPTOS.Item("10A").Total - COL_CONCEPTOS.Item("10A").Exento
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts days at the daily wage, and Cap2 is added as a plain amount. With Cap1 3,
    ''' SueldoDiario 250 and Cap2 100, the Total is 850. When Cap1 is 0, the previous Total is kept
    ''' and Cap2 is added on top of it.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                If COL_CONCEPTOS.Item("12").Cap1 <> 0 Then COL_CONCEPTOS.Item("12").Total = COL_CONCEPTOS.Item("12").Cap1 * .SueldoDiario
                COL_CONCEPTOS.Item("12").Total += COL_CONCEPTOS.Item("12").Cap2
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("12").Total
                COL_CONCEPTOS.Item("12").Exento = 0
                COL_CONCEPTOS.Item("12").Gravado = COL_CONCEPTOS.Item("12").Total - COL_CONCEPTOS.Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as the salary advance: Cap1 days at the daily wage plus the Cap2 amount, all
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                If COL_CONCEPTOS.Item("13").Cap1 <> 0 Then COL_CONCEPTOS.Item("13").Total = COL_CONCEPTOS.Item("13").Cap1 * .SueldoDiario
                COL_CONCEPTOS.Item("13").Total += COL_CONCEPTOS.Item("13").Cap2
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("13").Total
                COL_CONCEPTOS.Item("13").Exento = 0
                COL_CONCEPTOS.Item("13").Gravado = COL_CONCEPTOS.Item("13").Total - COL_CONCEPTOS.Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part. With Cap1 1000 and Cap2 400, the Total is
    ''' 1400, PGR1 grows by 1000 and EXEN by 400. The zero checks leave the locals at 0, which is
    ''' the same as reading the values directly.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            COL_CONCEPTOS = mCONCEPTOS
            Dim ValorP As Double
            Dim ValorE As Double
            If COL_CONCEPTOS.Item("14").Cap1 <> 0 Then ValorP = COL_CONCEPTOS.Item("14").Cap1
            If COL_CONCEPTOS.Item("14").Cap2 <> 0 Then ValorE = COL_CONCEPTOS.Item("14").Cap2
            COL_CONCEPTOS.Item("14").Total = ValorP + ValorE
            COL_CONCEPTOS.Item("PGR1").Total += ValorP
            COL_CONCEPTOS.Item("EXEN").Total += ValorE
            COL_CONCEPTOS.Item("14").Exento = ValorE
            COL_CONCEPTOS.Item("14").Gravado = ValorP
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both branches give Cap1 times twice the daily wage, which is 0 when Cap1 is 0, and then Cap2
    ''' is added. Capturado does not change the result. With Cap1 2, SueldoDiario 300 and Cap2 0,
    ''' the Total is 1200.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            COL_CONCEPTOS = mCONCEPTOS
            If COL_CONCEPTOS.Item("15").Capturado Then
                If COL_CONCEPTOS.Item("15").Cap1 <> 0 Then
                    COL_CONCEPTOS.Item("15").Total = COL_CONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    COL_CONCEPTOS.Item("15").Total = 0
                End If
            Else
                COL_CONCEPTOS.Item("15").Total = COL_CONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            COL_CONCEPTOS.Item("15").Total += COL_CONCEPTOS.Item("15").Cap2
            COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("15").Total
            COL_CONCEPTOS.Item("15").Exento = 0
            COL_CONCEPTOS.Item("15").Gravado = COL_CONCEPTOS.Item("15").Total - COL_CONCEPTOS.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days at the daily wage plus the Cap2 amount. When Cap1 is 0, the earlier Total is kept
    ''' and Cap2 is added to it.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                If COL_CONCEPTOS.Item("16").Cap1 <> 0 Then COL_CONCEPTOS.Item("16").Total = COL_CONCEPTOS.Item("16").Cap1 * .SueldoDiario
                COL_CONCEPTOS.Item("16").Total += COL_CONCEPTOS.Item("16").Cap2
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("16").Total
                COL_CONCEPTOS.Item("16").Exento = 0
                COL_CONCEPTOS.Item("16").Gravado = COL_CONCEPTOS.Item("16").Total - COL_CONCEPTOS.Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken directly as the amount, replacing any earlier Total, and is fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                COL_CONCEPTOS.Item("16A").Total = COL_CONCEPTOS.Item("16A").Cap1
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("16A").Total
                COL_CONCEPTOS.Item("16A").Exento = 0
                COL_CONCEPTOS.Item("16A").Gravado = COL_CONCEPTOS.Item("16A").Total - COL_CONCEPTOS.Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken directly as the amount, replacing any earlier Total, and is fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                COL_CONCEPTOS.Item("16B").Total = COL_CONCEPTOS.Item("16B").Cap1
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("16B").Total
                COL_CONCEPTOS.Item("16B").Exento = 0
                COL_CONCEPTOS.Item("16B").Gravado = COL_CONCEPTOS.Item("16B").Total - COL_CONCEPTOS.Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " + ex.Message)
        End Try
    End Function
    'p_17_FESTIVOTRABAJADO_
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                Dim per As CLS_PERIODO
                per = mPERIODO
                Dim SMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' Cap1 days at twice the daily wage plus Cap2. The full Total goes to PGR1, not
                ' only the taxable part. This overwrites the Total of 17 that p_10_HORAS_EXTRAS_
                ' adds to, so the later of the two decides the value that stays.
                COL_CONCEPTOS.Item("17").Total = COL_CONCEPTOS.Item("17").Cap1 * .SueldoDiario * 2 + COL_CONCEPTOS.Item("17").Cap2
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("17").Total
                COL_CONCEPTOS.Item("17").Exento = 0
                ' Half the Total is exempt, up to 5 minimum wages for fewer than 2 days and 10 for
                ' 2 or more. With SMG 200, 1 day and SueldoDiario 800, the Total is 1600 and 800
                ' is exempt. With 3 days, the Total is 4800; half is 2400, which is over 2000, so
                ' 2000 is exempt and 2800 is taxable.
                If COL_CONCEPTOS.Item("17").Cap1 < 2 Then
                    If COL_CONCEPTOS.Item("17").Total / 2 > SMG * 5 Then
                        COL_CONCEPTOS.Item("17").Exento = SMG * 5
                    Else
                        COL_CONCEPTOS.Item("17").Exento = COL_CONCEPTOS.Item("17").Total / 2
                    End If
                Else
                    If COL_CONCEPTOS.Item("17").Total / 2 > SMG * 10 Then
                        COL_CONCEPTOS.Item("17").Exento = SMG * 10
                    Else
                        COL_CONCEPTOS.Item("17").Exento = COL_CONCEPTOS.Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten, not accumulated, and this method does not add it to EXEN.
                COL_CONCEPTOS.Item("EX17").Total = COL_CONCEPTOS.Item("17").Exento
                COL_CONCEPTOS.Item("17").Gravado = COL_CONCEPTOS.Item("17").Total - COL_CONCEPTOS.Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    'p_18_DESCANSOTRABAJADO_
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rules as the worked-holiday method, applied to concept 18 and EX18. Days at twice
        ' the wage plus Cap2 give the Total, and half the Total is exempt up to 5 or 10 minimum
        ' wages depending on whether Cap1 is below 2.
        Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                COL_CONCEPTOS = mCONCEPTOS
                Dim per As CLS_PERIODO
                per = mPERIODO
                Dim SMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                COL_CONCEPTOS.Item("18").Total = COL_CONCEPTOS.Item("18").Cap1 * .SueldoDiario * 2 + COL_CONCEPTOS.Item("18").Cap2
                COL_CONCEPTOS.Item("PGR1").Total += COL_CONCEPTOS.Item("18").Total
                COL_CONCEPTOS.Item("18").Exento = 0
                If COL_CONCEPTOS.Item("18").Cap1 < 2 Then
                    If COL_CONCEPTOS.Item("18").Total / 2 > SMG * 5 Then
                        COL_CONCEPTOS.Item("18").Exento = SMG * 5
                    Else
                        COL_CONCEPTOS.Item("18").Exento = COL_CONCEPTOS.Item("18").Total / 2
                    End If
                Else
                    If COL_CONCEPTOS.Item("18").Total / 2 > SMG * 10 Then
                        COL_CONCEPTOS.Item("18").Exento = SMG * 10
                    Else
                        COL_CONCEPTOS.Item("18").Exento = COL_CONCEPTOS.Item("18").Total / 2
                    End If
                End If
                ' EX18 is overwritten here, while p_10_HORAS_EXTRAS_ adds to it and later moves it
                ' into EXEN.
                COL_CONCEPTOS.Item("EX18").Total = COL_CONCEPTOS.Item("18").Exento
                COL_CONCEPTOS.Item("18").Gravado = COL_CONCEPTOS.Item("18").Total - COL_CONCEPTOS.Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function

End Class
