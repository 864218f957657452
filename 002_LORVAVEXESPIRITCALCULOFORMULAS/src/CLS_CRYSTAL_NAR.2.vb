' Payroll concept formulas for the partial class CLS_CRYSTAL_NAR: each public p_ method reads a
' worker, a period and the shared concept collection, then sets Total, Exento and Gravado of one
' or more concepts keyed by code. Most of them also add the amount into an accumulator concept,
' PGR1 or PGR2. All formulas change the same mCONCEPTOS object in place, so a formula that reads
' another concept (08A reads 31) depends on that concept being computed first. The overtime
' formula merges time-extra records by week and splits each week's hours into double and triple
' hours. Each week is then priced by private helpers that return a Double array of amount, exempt,
' taxed and running exempt, and a per-week budget limits the exempt share. Each method catches its
' own errors and shows them in a message box instead of rethrowing.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pending days (DPEND) and their pay (05). A captured, nonzero Cap1 is used as the day count.
    ''' Otherwise days are derived only when the worker had no perceptions last period and the last
    ''' movement was A or R. Example: a movement on the 10th and a current period starting the 15th
    ''' give 5 days; with SueldoDiario 200, concept 05 becomes 1000.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            aConceptos = mCONCEPTOS
            ' ASGINO EL TOTAL PARA QUE ME AYUDE EN OTRAS FORMULAS
            aConceptos("DPEND").Total = 0
            ' DPEND is reset first, so a worker who meets neither branch ends with zero days.
            ' Concept 05 is not reset here, so its Total keeps any earlier value, and that value
            ' still reaches PGR1 below.
            If aConceptos("DPEND").Capturado = True Then
                If aConceptos("DPEND").Cap1 <> 0 Then
                    aConceptos("DPEND").Total = aConceptos("DPEND").Cap1
                    aConceptos("05").Cap1 = aConceptos("DPEND").Total
                    aConceptos("05").Total = aConceptos("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' VB And/Or evaluate both sides. All three conditions must hold: no perceptions in
                ' the previous period, a last movement of A or R, and (next line) that movement
                ' dated within the previous period's start and end.
                If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole calendar days from the movement to
                        ' the current period start. A movement after that start gives a negative
                        ' count, which is clamped to zero just below.
                        aConceptos("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If aConceptos("DPEND").Total < 0 Then
                            aConceptos("DPEND").Total = 0
                        End If
                        aConceptos("05").Cap1 = aConceptos("DPEND").Total
                        aConceptos("05").Total = aConceptos("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End If
            ' Runs on every path, so 05's Total, whether computed above or left from before, is
            ' added to PGR1 and booked as fully taxed.
            aConceptos("PGR1").Total += aConceptos("05").Total
            aConceptos("05").Exento = 0
            aConceptos("05").Gravado = aConceptos("05").Total - aConceptos("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit refund (06): a captured Cap1 replaces Total, and the whole amount is booked as
    ''' exempt with nothing taxed. Unlike the compensation concepts, nothing is added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            aConceptos = mCONCEPTOS
            If aConceptos("06").Capturado = True Then aConceptos("06").Total = aConceptos("06").Cap1
            aConceptos("06").Exento = aConceptos("06").Total
            aConceptos("06").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 07: a captured Cap1 becomes Total, while an uncaptured concept keeps its
    ''' existing Total. Either way that Total is added to PGR1 and booked as fully taxed.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            aConceptos = mCONCEPTOS
            If aConceptos("07").Capturado = True Then aConceptos("07").Total = aConceptos("07").Cap1
            aConceptos("PGR1").Total += aConceptos("07").Total
            aConceptos("07").Exento = 0
            aConceptos("07").Gravado = aConceptos("07").Total - aConceptos("07").Exento
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_07 for concept 08: a captured Cap1 replaces Total, which is then added to
    ''' PGR1 and booked as fully taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            aConceptos = mCONCEPTOS
            If aConceptos("08").Capturado = True Then aConceptos("08").Total = aConceptos("08").Cap1
            aConceptos("PGR1").Total += aConceptos("08").Total
            aConceptos("08").Exento = 0
            aConceptos("08").Gravado = aConceptos("08").Total - aConceptos("08").Exento
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 08A: a captured Cap1 is used directly. Otherwise 08A tops concept 31 up to
    ''' sixteen times the zone minimum wage. Example: a minimum of 100 gives 1600; with 31 at 1200,
    ''' 08A is 400. When 31 is zero, 08A stays zero. The result goes to PGR2, not PGR1, and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SalarioMinimo As Double
        Dim SalarioMinimoQCTTA As Double
        Dim SUELDOBASE As Double
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Dim aTrabajador As CLS_TRABAJADORc
        Try
            aConceptos = mCONCEPTOS
            aTrabajador = mTRABAJADOR
            aConceptos("08A").Total = 0
            ' Called on every run, whether or not 08A was captured.
            aTrabajador.LoadKardexBasico()

            If aConceptos("08A").Capturado Then
                aConceptos("08A").Total = aConceptos("08A").Cap1
            Else
                SalarioMinimo = gPARAMS02.SalarioMinimoZona
                ' Sixteen times the minimum wage. No lower bound is applied afterwards, so a
                ' concept 31 total above this figure gives a negative 08A.
                SalarioMinimoQCTTA = SalarioMinimo * 16
                If aConceptos("31").Total <> 0 Then
                    aConceptos("08A").Total = SalarioMinimoQCTTA - aConceptos("31").Total
                End If
            End If
            aConceptos("PGR2").Total += aConceptos("08A").Total
            aConceptos("08A").Exento = 0
            aConceptos("08A").Gravado = aConceptos("08A").Total - aConceptos("08A").Exento
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overtime, holidays worked and rest days for the period. Time-extra records are first merged
    ''' per week. Each week's hours are then split into doubles and triples, priced through the SUB_
    ''' helpers, and their exempt parts charged against a weekly budget, montoFijo. Totals for 10,
    ''' EX10 and 11 are reset here. Concepts 17, 18, 10C, EX17 and EX18, and every Cap1 field, are
    ''' only added to.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection, the method returns before any concept is reset.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim SEMANANterior As Integer
            Dim Contador As Integer
            Dim MinimoExento As Integer
            Dim cExento As Double
            Dim i As Integer
            Dim SEMANA1 As Integer
            Dim SEMANA2 As Integer
            Dim monResults As Double()
            Dim AcumulaExento As Double

            Dim PcteExento As Integer
            ' Pcte Exento Doble
            Dim PcteDoble As Integer

            ' Valor exento de calculo
            Dim Exento As Double

            ' Variable de cantidad Exenta, solicitada
            Dim nExentos As Integer

            ' Variables salari minimo
            Dim SalarioMinimo As Double
            Dim SalarioMinimoQCTTA As Double
            Dim SUELDOBASE As Double
            Dim aConceptos As CLS_COLLECTION_CONCEPTOS
            Dim aTrabajador As CLS_TRABAJADORc
            Dim aPeriodo As CLS_PERIODO
            Dim o As CLS_TIEMPoEXTRA
            Dim aHrsCncpts As CLS_TIEMPoEXTRA
            Dim aSalariosFijos As CLS_TIEMPoEXTRA_COLLECTION

            Dim Horas As Double
            Dim MontoAnterior As Double
            Dim paramenores As Integer
            Dim parahayor As Integer
            Dim paMayorA As Integer

            ' montoFijo is the exempt budget still available for the current week. It starts at a
            ' multiple of the minimum wage and drops as exempt amounts are charged.
            Dim montoFijo As Double
            Dim apxAux As Integer

            aPeriodo = mPERIODO
            aConceptos = mCONCEPTOS
            aTrabajador = mTRABAJADOR
            aConceptos("10").Total = 0
            aConceptos("EX10").Total = 0
            aConceptos("11").Total = 0
            AcumulaExento = 0

            ' Acumulo las horas extras, por cada semana que exista
            aSalariosFijos = New CLS_TIEMPoEXTRA_COLLECTION
            ' i counts every raw record. Later it is passed to the helpers as their nExentos
            ' argument.
            i = 0
            For Each o In mCONCEPTOSHrs
                i = i + 1
                ' Only consecutive records with the same Semana are merged, so the input must be
                ' ordered by week to get one aggregate per week. SEMANANterior starts at 0, so a
                ' first record whose Semana is 0 takes the lookup branch.
                If o.Semana <> SEMANANterior Then
                    aHrsCncpts = New CLS_TIEMPoEXTRA
                    aHrsCncpts.ClaveConcepto = o.Semana.ToString()
                Else
                    ' Fetches the aggregate already built for this week, using the week number as
                    ' its key.
                    aHrsCncpts = aSalariosFijos(o.Semana.ToString())
                End If
                With aHrsCncpts
                    .DescansoActuales += o.DescansoActuales
                    .DescansoAnteriores += o.DescansoAnteriores
                    .DescansoTotal += o.DescansoTotal
                    .FestivoActual += o.FestivoActual
                    .FestivoAnteriores += o.FestivoAnteriores
                    .FestivoTotal += o.FestivoTotal
                    .HorasExtraActuales += o.HorasExtraActuales
                    .HorasExtraAnteriores += o.HorasExtraAnteriores
                    .HorasExtraTotales += o.HorasExtraTotales
                    .HorasExtra_fijas += o.HorasExtra_fijas
                End With
                aHrsCncpts.ClavePeriodo = o.ClavePeriodo
                aHrsCncpts.Semana = o.Semana
                ' Add runs for every record, including those that reused an aggregate fetched from
                ' aSalariosFijos.
                aSalariosFijos.Add(aHrsCncpts)
                SEMANANterior = o.Semana
            Next

            Contador = 0
            SalarioMinimo = GetSalarioMinimo_(aTrabajador, aPeriodo)
            For Each o In aSalariosFijos
                ' A category starting with Q gets a weekly exempt budget of 10 minimum wages; any
                ' other category gets 5. The budget is refreshed at the start of each week.
                PcteExento = IIf(Mid(aPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                montoFijo = SalarioMinimo * PcteExento

                ' MontoAnterior carries the accumulated exempt across the helper calls for one
                ' week. It restarts when the week differs from the last one processed.
                If o.Semana <> Contador Then
                    MontoAnterior = 0
                End If

                ' Horas holds the raw record count i, not hours. The helpers receive it as
                ' nExentos, and SUB_DESCANSO_ multiplies its cap by it.
                Horas = i
                ' The double-hour threshold is 18 for Q categories and 9 otherwise. Example: 12
                ' hours in a non-Q period give 9 double hours and 3 triple hours.
                parahayor = IIf(Mid(aPeriodo.Categoria, 1, 1) = "Q", 18, 9)
                paMayorA = parahayor
                o.HorasExtraDobles += IIf(o.HorasExtraActuales >= paMayorA, paMayorA, o.HorasExtraActuales)
                o.HorasExtraTriples += IIf(o.HorasExtraActuales >= paMayorA, o.HorasExtraActuales - paMayorA, 0)

                ' The check reads aHrsCncpts, the aggregate last built by the grouping loop, not
                ' the current week o. It therefore gives the same answer for every week.
                If Not aHrsCncpts.IsSemanaTrunca Then
                    ' Helper arguments are, in order, Horas, MontoAnterior, nExentos and AcumEx.
                    ' Here they receive the doubles, 0, the record count and the running
                    ' MontoAnterior.
                    monResults = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, o.HorasExtraDobles, 0, Horas, MontoAnterior)
                    aConceptos("10").Cap1 += o.HorasExtraDobles
                    aConceptos("10").Total += monResults(0)
                    ' MontoAnterior grows by element 3, which the helper already returns as AcumEx
                    ' plus this call's exempt.
                    MontoAnterior += monResults(3)
                    Exento = monResults(1)
                    ' When the helper's exempt reaches the remaining weekly budget, only the
                    ' budget is booked as exempt and the budget drops to zero. This branch adds
                    ' nothing to PGR1.
                    If Exento >= montoFijo Then
                        aConceptos("EX10").Total += montoFijo
                        aConceptos("10").Exento += montoFijo
                        aConceptos("10").Gravado = aConceptos("10").Total - aConceptos("10").Exento
                        montoFijo = 0
                    Else
                        ' Under the budget, the helper's exempt part is booked and its taxed part
                        ' goes to PGR1. The budget then shrinks by the exempt amount, floored at
                        ' zero.
                        aConceptos("EX10").Total += monResults(1)
                        aConceptos("PGR1").Total += monResults(2)
                        aConceptos("10").Exento += monResults(1)
                        aConceptos("10").Gravado = aConceptos("10").Total - aConceptos("10").Exento
                        montoFijo -= monResults(1)
                        montoFijo = IIf(montoFijo <= 0, 0, montoFijo)
                    End If

                    ' Triple hours are always fully taxed: the helper leaves element 1 at zero and
                    ' sets element 2 equal to the amount.
                    monResults = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, o.HorasExtraTriples)
                    aConceptos("11").Cap1 += o.HorasExtraTriples
                    aConceptos("11").Total += monResults(0)
                    aConceptos("PGR1").Total += monResults(2)
                    aConceptos("11").Exento = 0
                    aConceptos("11").Gravado = aConceptos("11").Total - aConceptos("11").Exento

                    monResults = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, o.FestivoActual, 0, Horas, MontoAnterior)
                    aConceptos("17").Cap1 += o.FestivoActual
                    aConceptos("17").Total += monResults(0)
                    MontoAnterior += monResults(3)
                    Exento = monResults(1)
                    ' If the budget is already spent but the helper still reports a positive
                    ' exempt, 17 gets a token 0.01 exempt rather than nothing.
                    If Exento >= montoFijo Then
                        If montoFijo > 0 Then
                            aConceptos("EX17").Total += montoFijo
                            aConceptos("17").Exento += montoFijo
                            aConceptos("17").Gravado = aConceptos("17").Total - aConceptos("17").Exento
                            montoFijo = 0
                        Else
                            If aConceptos("17").Total <> 0 And Exento > 0 Then
                                aConceptos("EX17").Total += 0.01
                                aConceptos("17").Exento += 0.01
                                aConceptos("17").Gravado = aConceptos("17").Total - aConceptos("17").Exento
                                montoFijo = 0
                            End If
                        End If
                    Else
                        ' A Double used in an If is True when nonzero. In the holiday handling
                        ' only the exempt share is booked; the helper's taxed element 2 is not
                        ' added to PGR1, unlike for 10 and 18.
                        If Exento Then
                            aConceptos("EX17").Total += Exento
                            aConceptos("17").Exento += Exento
                            aConceptos("17").Gravado = aConceptos("17").Total - aConceptos("17").Exento
                            montoFijo -= Exento
                            montoFijo = IIf(montoFijo <= 0, 0, montoFijo)
                        Else
                            If aConceptos("17").Total <> 0 And Exento > 0 Then
                                aConceptos("EX17").Total += 0.01
                                aConceptos("17").Exento += 0.01
                                aConceptos("17").Gravado = aConceptos("17").Total - aConceptos("17").Exento
                                montoFijo = 0
                            End If
                        End If

                    End If

                    ' Rest days (18) use the same budget handling as doubles. The helper's cap is
                    ' multiplied by Horas, the record count.
                    monResults = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, o.DescansoActuales, 0, Horas, MontoAnterior)
                    aConceptos("18").Cap1 += o.DescansoActuales
                    aConceptos("18").Total += monResults(0)
                    MontoAnterior += monResults(3)
                    Exento = monResults(1)
                    If Exento >= montoFijo Then
                        aConceptos("EX18").Total += montoFijo
                        aConceptos("18").Exento += montoFijo
                        aConceptos("18").Gravado = aConceptos("18").Total - aConceptos("18").Exento
                        montoFijo = 0
                    Else
                        aConceptos("EX18").Total += monResults(1)
                        aConceptos("PGR1").Total += monResults(2)
                        aConceptos("18").Exento += monResults(1)
                        aConceptos("18").Gravado = aConceptos("18").Total - aConceptos("18").Exento
                        montoFijo -= monResults(1)
                        montoFijo = IIf(montoFijo <= 0, 0, montoFijo)
                    End If

                    ' Fixed overtime (10C) is not charged against montoFijo. Its exempt share goes
                    ' straight to EX10 and 10C, and its taxed share goes to PGR1.
                    monResults = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, o.HorasExtra_fijas, 0, Horas, MontoAnterior)
                    aConceptos("10C").Cap1 += o.HorasExtra_fijas
                    aConceptos("10C").Total += monResults(0)
                    aConceptos("EX10").Total += monResults(1)
                    aConceptos("PGR1").Total += monResults(2)
                    aConceptos("10C").Exento += monResults(1)
                    aConceptos("10C").Gravado = aConceptos("10C").Total - aConceptos("10C").Exento
                    MontoAnterior += monResults(3)
                    ' Contador changes only inside this block, so the MontoAnterior reset follows
                    ' the weeks that were actually processed.
                    Contador = o.Semana
                End If
            Next

            ' EX17 and EX18 are not reset by this method, so their whole current totals, including
            ' any earlier values, are added to EXEN.
            aConceptos("EXEN").Total += aConceptos("EX10").Total
            aConceptos("EXEN").Total += aConceptos("EX17").Total
            aConceptos("EXEN").Total += aConceptos("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay: the daily wage divided by 8, times 3, times the hours. Example:
    ''' SueldoDiario 400 and 2 hours give 300. Elements 0 and 2 hold the amount, elements 1 and 3
    ''' stay zero, and zero hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim aTrabajador As CLS_TRABAJADORc
        Dim Resultados(3) As Double
        Try
            aTrabajador = mTRABAJADOR
            ' Horas Extras HT = ((((SD / 8) X 3) X HE) X 1
            ' Exento
            If Horas > 0 Then
                Resultados(0) = ((aTrabajador.SueldoDiario / 8) * 3) * Horas
                Resultados(2) = Resultados(0)
                Resultados(2) = Resultados(0)
            End If
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            ' Exit Try skips the Return, so the function ends without a value and yields Nothing.
            ' The caller's indexing then fails inside the caller's own Try.
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay with an exempt share. Returns amount (0), exempt (1), taxed (2) and running
    ''' exempt (3). At or below minimum wage the whole amount is exempt. Otherwise half is exempt,
    ''' up to a cap of 10 or 5 minimum wages. Example: SueldoDiario 400, minimum 200, non-Q cap 1000
    ''' and 9 hours give 900, split 450 exempt and 450 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim aTrabajador As CLS_TRABAJADORc
        Dim aPeriodo As CLS_PERIODO
        Dim Resultados(4) As Double
        Dim PcteExento As Integer
        Dim SalarioMinimo As Double
        Dim Exento As Double
        Try
            aTrabajador = mTRABAJADOR
            aPeriodo = mPERIODO
            ' Horas Extras HD = ((((SD / 8) X 2) X HE) X 1
            ' Exento
            If Horas > 0 Then
                SalarioMinimo = GetSalarioMinimo_(aTrabajador, aPeriodo)
                PcteExento = IIf(Mid(aPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                Exento = SalarioMinimo * PcteExento
                Resultados(0) = ((aTrabajador.SueldoDiario / 8) * 2) * Horas
                If aTrabajador.SueldoDiario <= SalarioMinimo Then
                    Resultados(1) = Resultados(0)
                    Resultados(3) = Resultados(0)
                Else
                    If (Resultados(0) / 2) <= Exento Then
                        Resultados(1) = Resultados(0) / 2
                        Resultados(2) = Resultados(0) / 2
                        Resultados(3) = Resultados(0) / 2
                    Else
                        Resultados(1) = Exento
                        Resultados(2) = Resultados(0) - Exento
                        Resultados(3) = Exento
                    End If
                End If
                ' Applies the cap across calls. Example: with AcumEx 700 and 450 new, 1150 exceeds
                ' 1000, so the exempt becomes 300 and element 3 becomes 1000. Element 2 keeps the
                ' value set above.
                If (AcumEx + Resultados(3)) > Exento Then
                    Resultados(1) = Exento - AcumEx
                    If Resultados(1) < 0 Then Resultados(1) = 0
                    Resultados(3) = Exento
                Else
                    Resultados(3) = AcumEx + Resultados(3)
                End If
            End If
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime: the daily wage divided by 7, times 2, times the hours. The cap is fixed at 5
    ''' minimum wages for every category. Example: SueldoDiario 350 and 2 hours give 200. The exempt
    ''' split and the cross-call cap work as in the double-hour helper.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim aTrabajador As CLS_TRABAJADORc
        Dim aPeriodo As CLS_PERIODO
        Dim Resultados(4) As Double
        Dim PcteExento As Integer
        Dim SalarioMinimo As Double
        Dim Exento As Double
        Try
            aTrabajador = mTRABAJADOR
            aPeriodo = mPERIODO
            ' Exento
            If Horas > 0 Then
                SalarioMinimo = GetSalarioMinimo_(aTrabajador, aPeriodo)
                Exento = SalarioMinimo * 5
                Resultados(0) = ((aTrabajador.SueldoDiario / 7) * 2) * Horas
                If aTrabajador.SueldoDiario <= SalarioMinimo Then
                    Resultados(1) = Resultados(0)
                    Resultados(3) = Resultados(0)
                Else
                    If (Resultados(0) / 2) <= Exento Then
                        Resultados(1) = Resultados(0) / 2
                        Resultados(2) = Resultados(0) / 2
                        Resultados(3) = Resultados(0) / 2
                    Else
                        Resultados(1) = Exento
                        Resultados(2) = Resultados(0) - Exento
                        Resultados(3) = Exento
                    End If
                End If
                If (AcumEx + Resultados(3)) > Exento Then
                    Resultados(1) = Exento - AcumEx
                    If Resultados(1) < 0 Then Resultados(1) = 0
                    Resultados(3) = Exento
                Else
                    Resultados(3) = AcumEx + Resultados(3)
                End If
            End If
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day. The cap is 5 minimum wages times nExentos, so
    ''' a zero nExentos gives a zero cap, and above minimum wage nothing is then exempt. Example:
    ''' SueldoDiario 300 and 1 day give 600.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        'Pago normal por descanso("18")
        'Este método funciona para cualquier tipo de calculo ya sea normal nómina especial u otra
        Dim aTrabajador As CLS_TRABAJADORc
        Dim aPeriodo As CLS_PERIODO
        Dim Resultados(4) As Double
        Dim PcteExento As Integer
        Dim SalarioMinimo As Double
        Dim Exento As Double
        Try
            aTrabajador = mTRABAJADOR
            aPeriodo = mPERIODO
            If Dias > 0 Then
                SalarioMinimo = GetSalarioMinimo_(aTrabajador, aPeriodo)
                Exento = SalarioMinimo * 5 * nExentos
                Resultados(0) = (aTrabajador.SueldoDiario * 2) * Dias
                If aTrabajador.SueldoDiario <= SalarioMinimo Then
                    Resultados(1) = Resultados(0)
                    Resultados(3) = Resultados(0)
                Else
                    If (Resultados(0) / 2) <= Exento Then
                        Resultados(1) = Resultados(0) / 2
                        Resultados(2) = Resultados(0) / 2
                        Resultados(3) = Resultados(0) / 2
                    Else
                        Resultados(1) = Exento
                        Resultados(2) = Resultados(0) - Exento
                        Resultados(3) = Exento
                    End If
                End If
                If (AcumEx + Resultados(3)) > Exento Then
                    Resultados(1) = Exento - AcumEx
                    If Resultados(1) < 0 Then Resultados(1) = 0
                    Resultados(3) = Exento
                Else
                    Resultados(3) = AcumEx + Resultados(3)
                End If
            End If
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Holiday-worked pay is twice the daily wage per day. The exempt share is capped at 5 minimum
    ''' wages for each day started. Example: a minimum of 200 and 1.5 days give a cap of 2000.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        'Pago normal por festivo trabajado("17")
        'Este método funciona para cualquier tipo de calculo ya sea normal nómina especial u otra
        'Variable n(Hablan de un tope de dias exentos aquí si utilizaremos nExentos)
        Dim aTrabajador As CLS_TRABAJADORc
        Dim aPeriodo As CLS_PERIODO
        Dim Resultados(4) As Double
        Dim PcteExento As Integer
        Dim SalarioMinimo As Double
        Dim Exento As Double
        Try
            aTrabajador = mTRABAJADOR
            aPeriodo = mPERIODO
            If Dias > 0 Then
                SalarioMinimo = GetSalarioMinimo_(aTrabajador, aPeriodo)
                ' Rounds the days up to whole days for the cap: 1.5 counts as 2, and exactly 2
                ' stays 2. The nExentos value passed by the caller is overwritten here.
                nExentos = IIf((Dias - Math.Truncate(CDec(Dias))) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))

                Exento = SalarioMinimo * 5 * nExentos
                Resultados(0) = (aTrabajador.SueldoDiario * 2) * Dias
                If aTrabajador.SueldoDiario <= SalarioMinimo Then
                    Resultados(1) = Resultados(0)
                    Resultados(3) = Resultados(0)
                Else
                    If (Resultados(0) / 2) <= Exento Then
                        Resultados(1) = Resultados(0) / 2
                        Resultados(2) = Resultados(0) / 2
                        Resultados(3) = Resultados(0) / 2
                    Else
                        Resultados(1) = Exento
                        Resultados(2) = Resultados(0) - Exento
                        Resultados(3) = Exento
                    End If
                End If
                If (AcumEx + Resultados(3)) > Exento Then
                    Resultados(1) = Exento - AcumEx
                    If Resultados(1) < 0 Then Resultados(1) = 0
                    Resultados(3) = Exento
                Else
                    Resultados(3) = AcumEx + Resultados(3)
                End If
            End If
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Captured double hours (10A): a captured Cap1 becomes Total, which is added to PGR1 and
    ''' booked as fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            aConceptos = mCONCEPTOS
            If aConceptos("10A").Capturado = True Then aConceptos("10A").Total = aConceptos("10A").Cap1
            aConceptos("PGR1").Total += aConceptos("10A").Total
            aConceptos("10A").Exento = 0
            aConceptos("10A").Gravado = aConceptos("10A").Total - aConceptos("10A").Exento
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

End Class
