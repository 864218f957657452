' Computes overtime and premium-pay payroll concepts for one worker in one period, splitting each
' amount into an exempt part and a taxed part. p_10_HORAS_EXTRAS_ first merges consecutive
' overtime records of the same week. For each merged entry it calls the private SUB_ helpers,
' which return Double arrays of total, exempt, taxed and running exempt, and it draws their exempt
' parts from one shared budget for concepts 10, 17, 18 and 10C. It then sums EX10, EX17 and EX18
' into EXEN. p_15, p_17 and p_18 work alone from captured values, and p_17 and p_18 assign EX17
' and EX18 where p_10 adds to them, so the order of calls changes the exempt totals. Every method
' catches its own exceptions and shows them in a MessageBox instead of rethrowing.
Imports System.Windows.Forms
Imports MinetraCore.v5._2._3._0.ManejoMonedas
Imports MinetraLogic.v5._2._3._0
Imports Procesos.Nomina


Partial Public Class CLS_CRYSTAL_SYTEFEN

    Implements I_FORMULARIO


    ''' <summary>
    ''' Results are written into the concept entries of mCONCEPTOS rather than returned; the
    ''' function result itself is never assigned.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime records nothing is reset or computed, so every concept keeps its
        ' previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            Dim xPERIODO = mPERIODO
            Dim xCONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR = mTRABAJADOR

            Dim mHORAS As CLS_TIEMPoEXTRA
            Dim mHxSEM As CLS_TIEMPoEXTRA

            'para llevar los importes
            xCONCEPTOS("10").Total = 0
            ' Only the totals of 10, EX10 and 11 are zeroed. Exento fields and concepts 17, 18,
            ' 10C, EX17, EX18 and EXEN are added to, so whatever they hold on entry is carried
            ' into the results.
            xCONCEPTOS("EX10").Total = 0
            xCONCEPTOS("11").Total = 0


            Dim UMA#
            ' Number of weekly overtime hours paid as doubles; hours beyond it become triples.
            Dim DblHrEx As Integer
            Dim SalarioXHX#

            Dim HxFijas() As Double
            Dim HxPhX() As Double
            Dim HxTriples() As Double
            Dim HxFestivo() As Double
            Dim HxDescanso() As Double

            Dim K As Integer
            Dim KTriple As Integer

            'manejo de exentos
            Dim AcumEx As Double = 0 'se inicializa con cada semana

            ' Exempt amount reported by the latest helper call, compared with the remaining budget
            ' SalarioXHX.
            Dim cexentoimporte As Double

            Dim xSemAux As Integer

            ' Per-week aggregates keyed by the week number as text in ClaveConcepto; the second
            ' loop works only on these.
            Dim COL_HRSxSEM As New CLS_TIEMPoEXTRA_COLLECTION

            ' contSemanas counts input records, not distinct weeks; its final value reaches the
            ' helpers as nExentos through i.
            Dim i As Double, contSemanas As Integer = 0

            'para tener los registros por semana y con ello trabajar los importes
            For Each mHxSEM In mCONCEPTOSHrs

                contSemanas += 1

                ' A new week object is started whenever Semana differs from the previous record's,
                ' so records of one week are merged only when they arrive next to each other.
                If mHxSEM.Semana <> xSemAux Then

                    mHORAS = New CLS_TIEMPoEXTRA

                    ' The week number as text is the key that Item later uses to find this object
                    ' again.
                    mHORAS.ClaveConcepto = mHxSEM.Semana.ToString

                Else

                    'por semana toma las horas extra de todos los conceptos
                    mHORAS = COL_HRSxSEM.Item(mHxSEM.Semana.ToString)

                End If

                ' Actual, previous and total figures for rest days, holidays and overtime, plus
                ' fixed hours, are summed across the records of the week.
                mHORAS.DescansoActuales += mHxSEM.DescansoActuales
                mHORAS.DescansoAnteriores += mHxSEM.DescansoAnteriores
                mHORAS.DescansoTotal += mHxSEM.DescansoTotal

                mHORAS.FestivoActual += mHxSEM.FestivoActual
                mHORAS.FestivoAnteriores += mHxSEM.FestivoAnteriores
                mHORAS.FestivoTotal += mHxSEM.FestivoTotal

                mHORAS.HorasExtraActuales += mHxSEM.HorasExtraActuales
                mHORAS.HorasExtraAnteriores += mHxSEM.HorasExtraAnteriores
                mHORAS.HorasExtraTotales += mHxSEM.HorasExtraTotales
                mHORAS.HorasExtra_fijas += mHxSEM.HorasExtra_fijas

                mHORAS.ClavePeriodo = mHxSEM.ClavePeriodo
                mHORAS.Semana = mHxSEM.Semana

                COL_HRSxSEM.Add(mHORAS)

                'llevamos el numero de semana en turno.

                xSemAux = mHxSEM.Semana

            Next

            ' Cleared so the week-change test in the second loop starts fresh.
            xSemAux = 0

            'valor de la uma configurada segun el concepto
            UMA = IIf(xCONCEPTOS("10").Exento_UMA,
                      gPARAMS02.UMA_Diario,
                      gPARAMS02.SalarioMinimoDf)

            ' UMA was chosen once from concept 10's Exento_UMA flag. K and SalarioXHX are
            ' recomputed on every iteration, so the exempt budget restarts for each entry, while
            ' AcumEx restarts only when Semana changes. Example: UMA 100 gives a budget of 1000
            ' for a category starting with Q and 500 otherwise.
            For Each mHxSEM In COL_HRSxSEM

                'definimos la constante segun tipo de periodo q
                K = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                'monto de 1 horas extras
                SalarioXHX = UMA * K

                'reiniciamos el acumulado si es un cambio de semana
                If mHxSEM.Semana <> xSemAux Then

                    AcumEx = 0

                End If

                ' i is the total record count from the first loop and is the same for every week.
                i = contSemanas

                KTriple = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                ' Doubles cap: 18 hours for categories starting with Q, 9 otherwise.
                DblHrEx = KTriple

                'ingresos hr extras
                'obtenidas con fechas y horas capturadas
                mHxSEM.HorasExtraDobles += IIf(mHxSEM.HorasExtraActuales >= DblHrEx, DblHrEx, mHxSEM.HorasExtraActuales)
                ' Example with cap 9: 12 actual hours give 9 doubles and 3 triples, and 6 hours
                ' give 6 doubles and 0 triples. Both fields are added to, so values already on the
                ' record are kept.
                mHxSEM.HorasExtraTriples += IIf(mHxSEM.HorasExtraActuales >= DblHrEx, mHxSEM.HorasExtraActuales - DblHrEx, 0)

                ' The flag is read from mHORAS, the last week object built by the first loop, so
                ' one value governs every iteration. When it is set, no amounts are computed and
                ' xSemAux is not updated.
                If Not mHORAS.IsSemanaTrunca Then

                    'horas dobles                      'semana nominal
                    HxPhX = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                       mHxSEM.HorasExtraDobles,
                                                       0,
                                                       CInt(i),
                                                       AcumEx,
                                                       xCONCEPTOS("10").Exento_UMA)

                    ' HxPhX holds the total (0), exempt (1), taxed (2) and accumulated exempt (3)
                    ' for the doubles.
                    xCONCEPTOS("10").Cap1 += mHxSEM.HorasExtraDobles
                    'valor de las horas extras dobles
                    xCONCEPTOS("10").Total += HxPhX(0)

                    'el acumulado 10 es la shx doble pagada en exento + gravada

                    AcumEx += HxPhX(3)

                    'importe exento de la ultima semana aplicada
                    cexentoimporte = HxPhX(1)

                    'se ejecutara cuando el exento sea mayor o igual al calculado
                    If cexentoimporte >= SalarioXHX Then

                        ' The exempt part reaches or exceeds the remaining budget, so only the
                        ' budget is credited to EX10 and concept 10. That exhausts it for the
                        ' holidays, rest days and fixed hours of this entry.
                        xCONCEPTOS("EX10").Total += SalarioXHX
                        xCONCEPTOS("10").Exento += SalarioXHX
                        xCONCEPTOS("10").Gravado = xCONCEPTOS("10").Total - xCONCEPTOS("10").Exento

                        SalarioXHX = 0

                    Else

                        ' Otherwise the full exempt amount is credited and subtracted from the
                        ' budget, clamped at zero. Example: a budget of 500 and exempt 300 give
                        ' EX10 +300 and leave a budget of 200.
                        xCONCEPTOS("EX10").Total += HxPhX(1)
                        xCONCEPTOS("10").Exento += HxPhX(1)
                        xCONCEPTOS("10").Gravado = xCONCEPTOS("10").Total - xCONCEPTOS("10").Exento

                        SalarioXHX -= HxPhX(1)
                        SalarioXHX = IIf(SalarioXHX <= 0, 0, SalarioXHX)

                    End If

                    'calculo de triples 

                    'horas triples                      'semana nominal   
                    HxTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHxSEM.HorasExtraTriples)

                    ' Triples are always fully taxed: concept 11's exempt is forced to 0, so
                    ' Gravado equals the accumulated Total.
                    xCONCEPTOS("11").Cap1 += mHxSEM.HorasExtraTriples
                    'valor de las horas extras triples
                    xCONCEPTOS("11").Total += HxTriples(0)

                    xCONCEPTOS("11").Exento = 0 '*
                    xCONCEPTOS("11").Gravado = xCONCEPTOS("11").Total - xCONCEPTOS("11").Exento


                    'festivos

                    HxFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                             mHxSEM.FestivoActual,
                                             0,
                                             i,
                                             AcumEx,
                                             xCONCEPTOS("17").Exento_UMA)

                    ' The holiday helper recomputes nExentos from the days itself, so the i passed
                    ' in does not change its cap.
                    xCONCEPTOS("17").Cap1 += mHxSEM.FestivoActual
                    'valor de los festivos trabajados
                    xCONCEPTOS("17").Total += HxFestivo(0)

                    ' AcumEx grows by the holiday exempt before the rest-day and fixed-hour calls
                    ' receive it.
                    AcumEx += HxFestivo(3)

                    '3.- importe exento de dias festivos trabajados
                    cexentoimporte = HxFestivo(1)

                    ' Same budget rule as the doubles, but only while budget remains. Continuing
                    ' the example, a budget of 200 and holiday exempt 250 credit 200 to EX17 and
                    ' concept 17 and zero the budget.
                    If cexentoimporte >= SalarioXHX And SalarioXHX > 0 Then

                        xCONCEPTOS("EX17").Total += SalarioXHX
                        xCONCEPTOS("17").Exento += SalarioXHX
                        xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento

                        SalarioXHX = 0

                    ElseIf cexentoimporte > 0 And SalarioXHX > 0 And cexentoimporte < SalarioXHX Then

                        xCONCEPTOS("EX17").Total += HxFestivo(1)
                        xCONCEPTOS("17").Exento += HxFestivo(1)
                        xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento

                        SalarioXHX -= HxFestivo(1)
                        SalarioXHX = IIf(SalarioXHX <= 0, 0, SalarioXHX)

                    Else

                        ' The budget is already spent, so no exempt is added. Gravado is refreshed
                        ' from the current Total and the budget stays 0, so the whole new holiday
                        ' amount counts as taxed.
                        If xCONCEPTOS("17").Total <> 0 And cexentoimporte > 0 Then

                            xCONCEPTOS("EX17").Total += 0
                            xCONCEPTOS("17").Exento += 0
                            xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento

                            SalarioXHX = 0

                        End If

                    End If


                    'descansos

                    HxDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                               mHxSEM.DescansoActuales,
                                               0,
                                               i,
                                               AcumEx,
                                               xCONCEPTOS("18").Exento_UMA)

                    ' Rest days follow the holiday pattern, feeding concept 18 and EX18.
                    xCONCEPTOS("18").Cap1 += mHxSEM.DescansoActuales
                    'valor de los descansos trabajados
                    xCONCEPTOS("18").Total += HxDescanso(0)

                    ' The rest-day helper uses the i it received as its count of five-unit exempt
                    ' blocks.
                    AcumEx += HxDescanso(3)

                    '3.- importe exento de dias de descanso trabajados
                    cexentoimporte = HxDescanso(1)

                    If cexentoimporte >= SalarioXHX And SalarioXHX > 0 Then

                        xCONCEPTOS("EX18").Total += SalarioXHX
                        xCONCEPTOS("18").Exento += SalarioXHX
                        xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento

                        SalarioXHX = 0

                    ElseIf cexentoimporte > 0 And SalarioXHX > 0 And cexentoimporte < SalarioXHX Then

                        xCONCEPTOS("EX18").Total += HxDescanso(1)
                        xCONCEPTOS("18").Exento += HxDescanso(1)
                        xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento

                        SalarioXHX -= HxDescanso(1)
                        SalarioXHX = IIf(SalarioXHX <= 0, 0, SalarioXHX)

                    Else
                        ' As with holidays, no budget left means the new rest-day amount is taxed
                        ' in full.
                        If xCONCEPTOS("18").Total <> 0 And cexentoimporte > 0 Then

                            xCONCEPTOS("EX18").Total += 0
                            xCONCEPTOS("18").Exento += 0
                            xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento

                            SalarioXHX = 0

                        End If
                    End If


                    'horas fijas

                    HxFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                       mHxSEM.HorasExtra_fijas,
                                                       0,
                                                       CInt(i),
                                                       AcumEx,
                                                       xCONCEPTOS("10C").Exento_UMA)

                    ' Fixed hours are paid on concept 10C, but their exempt part is credited to
                    ' EX10, which the doubles also use.
                    xCONCEPTOS("10C").Cap1 += mHxSEM.HorasExtra_fijas
                    xCONCEPTOS("10C").Total += HxFijas(0)

                    ' Index 1 is accumulated here; the fixed-hour helper always sets it equal to
                    ' index 3.
                    AcumEx += HxFijas(1)

                    '3.- importe exento de horas fijas
                    cexentoimporte = HxFijas(1)

                    If cexentoimporte >= SalarioXHX And SalarioXHX > 0 Then

                        xCONCEPTOS("EX10").Total += SalarioXHX
                        xCONCEPTOS("10C").Exento += SalarioXHX
                        xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento

                        SalarioXHX = 0

                    ElseIf cexentoimporte > 0 And SalarioXHX > 0 And cexentoimporte < SalarioXHX Then

                        xCONCEPTOS("EX10").Total += HxFijas(1)
                        xCONCEPTOS("10C").Exento += HxFijas(1)
                        xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento

                        SalarioXHX -= HxFijas(1)
                        SalarioXHX = IIf(SalarioXHX <= 0, 0, SalarioXHX)

                    Else

                        ' This test also accepts a zero exempt amount, so any non-zero 10C total
                        ' with no budget left refreshes Gravado and zeroes the budget.
                        If xCONCEPTOS("10C").Total <> 0 And cexentoimporte >= 0 Then

                            xCONCEPTOS("EX10").Total += 0
                            xCONCEPTOS("10C").Exento += 0
                            xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento

                            SalarioXHX = 0

                        End If
                    End If


                    'tomamos el numero de la semana
                    xSemAux = mHxSEM.Semana

                End If

            Next

            ' EXEN is added to, not assigned. Fixed-hour exemptions reach it through EX10.
            xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX10").Total
            xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX17").Total
            xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX18").Total


        Catch ex As Exception
            ' An error stops the remaining steps, and totals already written stay in the concepts.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values double-paid overtime at SueldoDiario / 8 × 2 per hour and splits it against a cap of
    ''' ExentoXDia × IndiceD. It then limits the exempt part by AcumEx. Returns zeros when Horas is
    ''' not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()

        ' Indexes: 0 total, 1 exempt, 2 taxed, 3 accumulated exempt after this call.
        Dim xHX(4) As Double

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xPERIODO = mPERIODO

            'Monto de Exento Por Dia-------------------------------- 
            Dim ExentoXDia As Double
            Dim SalarioXPeriodo As Double
            '-------------------------------------------------------- 

            If Horas > 0 Then

                'VALOR DE LA UMA
                ExentoXDia = IIf(ExentoUMA,
                                 gPARAMS02.UMA_Diario,
                                 gPARAMS02.SalarioMinimoDf)

                ' Cap in daily units: 10 for categories starting with Q, 5 otherwise.
                Dim IndiceD As Double = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                'monto de 1 horas extras

                SalarioXPeriodo = ExentoXDia * IndiceD

                'dobles 
                xHX(0) = xTRAB.SueldoDiario / 8 * 2 * Horas

                'exento
                If xTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    ' At or below SalarioMinimoDf the whole amount is exempt. Otherwise half is
                    ' exempt up to the cap. Example: SueldoDiario 400 and 9 hours give 900; with
                    ' cap 500 half (450) fits, so 450 is exempt and 450 taxed, while with cap 300
                    ' the exempt is 300 and the taxed 600.
                    xHX(1) = xHX(0)
                    xHX(3) = xHX(0)

                ElseIf xHX(0) / 2 <= SalarioXPeriodo Then

                    'gravado
                    xHX(1) = xHX(0) / 2
                    xHX(2) = xHX(0) / 2
                    xHX(3) = xHX(0) / 2

                Else

                    xHX(1) = SalarioXPeriodo
                    xHX(2) = xHX(0) - SalarioXPeriodo
                    xHX(3) = SalarioXPeriodo

                End If

                ' Example with cap 500, AcumEx 100 and index 3 at 450: 550 exceeds 500, so exempt
                ' becomes 400 and index 3 the cap 500. With AcumEx 0 the sum fits and index 3
                ' becomes 450.
                If AcumEx + xHX(3) > SalarioXPeriodo Then

                    'calculamos lo q se tiene de margen
                    xHX(1) = SalarioXPeriodo - AcumEx

                    ' An accumulator already past the cap yields no exempt instead of a negative
                    ' one.
                    If xHX(1) < 0 Then xHX(1) = 0

                    xHX(3) = SalarioXPeriodo

                Else

                    xHX(3) = AcumEx + xHX(3)

                End If

            End If

            Return xHX

        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing of the
            ' result fails into its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values triple-paid hours at SueldoDiario / 8 × 3 per hour; for example 400 daily and 3 hours
    ''' give 450. Index 2 (taxed) equals the total and index 1 (exempt) stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim xHX(3) As Double

        Try

            Dim xTRAB = mTRABAJADOR

            If Horas > 0 Then

                'triples
                xHX(0) = xTRAB.SueldoDiario / 8 * 3 * Horas


                'todos de ISR
                xHX(2) = xHX(0)
                xHX(2) = xHX(0)

            End If

            ' The array has four elements; the caller reads only index 0.
            Return xHX

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values worked holidays at twice SueldoDiario per day, with an exempt cap of five daily units
    ''' per started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim xHX(4) As Double

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xPERIODO = mPERIODO

            'Monto de Exento Por Dia-------------------------------- 
            Dim ExentoXDia As Double
            '-------------------------------------------------------- 

            Dim importeExentoF As Double

            If Dias > 0 Then

                ExentoXDia = IIf(ExentoUMA,
                                 gPARAMS02.UMA_Diario,
                                 gPARAMS02.SalarioMinimoDf)

                'calcula si tiene media tiempo en el festivo
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ' nExentos is rounded up to whole days first: 1.5 days give 2 and a cap of
                ' ExentoXDia × 10, and 2 days give the same cap.
                importeExentoF = ExentoXDia * 5 * nExentos

                xHX(0) = xTRAB.SueldoDiario * 2 * Dias

                ' Same split as the doubles: fully exempt at or below SalarioMinimoDf, otherwise
                ' half exempt up to the cap. Index 3 copies the exempt amount with no accumulator
                ' check. Example: SueldoDiario 300 and 1.5 days give 900, and half (450) is
                ' compared with the cap.
                If xTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    xHX(1) = xHX(0)
                    xHX(3) = xHX(0)

                ElseIf xHX(0) / 2 <= importeExentoF Then

                    xHX(1) = xHX(0) / 2
                    xHX(2) = xHX(0) / 2
                    xHX(3) = xHX(0) / 2

                Else

                    xHX(1) = importeExentoF
                    xHX(2) = xHX(0) - importeExentoF
                    xHX(3) = importeExentoF

                End If

            End If

            Return xHX

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values worked rest days like holidays, but the cap uses nExentos exactly as received,
    ''' without rounding from the days.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim xHX(4) As Double

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xPERIODO = mPERIODO


            Dim ExentoXDia As Double

            ' Cap = ExentoXDia × 5 × nExentos, so nExentos 2 with ExentoXDia 100 gives 1000. A
            ' zero nExentos gives cap 0, so above minimum wage the whole amount is taxed.
            Dim importeExentoD As Double

            If Dias > 0 Then

                ExentoXDia = IIf(ExentoUMA,
                                 gPARAMS02.UMA_Diario,
                                 gPARAMS02.SalarioMinimoDf)

                'dia de descanso
                importeExentoD = ExentoXDia * 5 * nExentos


                xHX(0) = xTRAB.SueldoDiario * 2 * Dias

                ' Same three-way split as the holiday helper.
                If xTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    xHX(1) = xHX(0)
                    xHX(3) = xHX(0)

                ElseIf xHX(0) / 2 <= importeExentoD Then

                    xHX(1) = xHX(0) / 2
                    xHX(2) = xHX(0) / 2
                    xHX(3) = xHX(0) / 2

                Else

                    xHX(1) = importeExentoD
                    xHX(2) = xHX(0) - importeExentoD
                    xHX(3) = importeExentoD

                End If

            End If

            Return xHX

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values fixed overtime hours at SueldoDiario / 7 × 2 per hour against a flat cap of five
    ''' daily units, with no category factor and no accumulator check.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim xHX(4) As Double

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xPERIODO = mPERIODO

            Dim ExentoXDia As Double
            Dim SalarioXPeriodo As Double

            If Horas > 0 Then

                ExentoXDia = IIf(ExentoUMA,
                                 gPARAMS02.UMA_Diario,
                                 gPARAMS02.SalarioMinimoDf)

                SalarioXPeriodo = ExentoXDia * 5

                ' Example: SueldoDiario 350 and 4 hours give 400. With ExentoXDia 100 the cap is
                ' 500, so half (200) is exempt and 200 taxed.
                xHX(0) = xTRAB.SueldoDiario / 7 * 2 * Horas

                If xTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    xHX(1) = xHX(0)
                    xHX(3) = xHX(0)

                ElseIf xHX(0) / 2 <= SalarioXPeriodo Then

                    xHX(1) = xHX(0) / 2
                    xHX(2) = xHX(0) / 2
                    xHX(3) = xHX(0) / 2

                Else

                    xHX(1) = SalarioXPeriodo
                    xHX(2) = xHX(0) - SalarioXPeriodo
                    xHX(3) = SalarioXPeriodo

                End If

            End If

            Return xHX

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Double-shift pay on concept 15, always fully taxed. When captured, Cap1 counts shifts at
    ''' twice SueldoDiario and takes priority. Cap2 is used as a direct amount only when Cap1 is 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("15").Capturado Then

                    If .Item("15").Cap1 <> 0 Then

                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                    ElseIf .Item("15").Cap2 <> 0 Then

                        .Item("15").Total = .Item("15").Cap2

                    Else

                        .Item("15").Total = 0

                    End If

                Else

                    ' Not captured: only Cap1 counts, and Cap1 of 0 gives 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                End If

                .Item("15").Exento = 0                   'siempre
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worked-holiday pay on concept 17: Cap1 days at twice SueldoDiario plus Cap2 as an extra
    ''' amount, both always applied. Exempt is half the total, capped at 5 units for fewer than 2
    ''' days and 10 units otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xCONCEPTOS = mCONCEPTOS
            Dim xPERIODO = mPERIODO

            ' The unit is chosen by the text flag AplicaUma equal to SI, not by Exento_UMA as in
            ' p_10.
            Dim UMA As Double = IIf(xCONCEPTOS("17").AplicaUma = "SI",
                                    gPARAMS02.UMA_Diario,
                                    gPARAMS02.SalarioMinimoDf)

            'el sabado es domingo los cuenta como doble
            xCONCEPTOS("17").Total = xCONCEPTOS("17").Cap1 * xTRAB.SueldoDiario * 2 + xCONCEPTOS("17").Cap2

            ' PGR1 is added to, so each call adds this holiday total again.
            xCONCEPTOS("PGR1").Total += xCONCEPTOS("17").Total

            xCONCEPTOS("17").Exento = 0

            ' Examples with UMA 100: Cap1 1 and SueldoDiario 300 give 600, and half (300) is under
            ' 500, so 300 is exempt. Cap1 3 with SueldoDiario 500 gives 3000, and half (1500) is
            ' capped at 1000.
            If xCONCEPTOS("17").Cap1 < 2 Then

                If xCONCEPTOS("17").Total / 2 > UMA * 5 Then
                    xCONCEPTOS("17").Exento = UMA * 5
                Else
                    xCONCEPTOS("17").Exento = xCONCEPTOS("17").Total / 2
                End If

            Else

                If xCONCEPTOS("17").Total / 2 > UMA * 10 Then
                    xCONCEPTOS("17").Exento = UMA * 10
                Else
                    xCONCEPTOS("17").Exento = xCONCEPTOS("17").Total / 2
                End If

            End If

            ' EX17 is assigned here, replacing anything p_10_HORAS_EXTRAS_ added to it.
            xCONCEPTOS("EX17").Total = xCONCEPTOS("17").Exento
            xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worked rest-day pay on concept 18, with the same exempt rule as p_17 and nothing added to
    ''' PGR1. Total is recomputed only when the concept is captured; otherwise the stored Total is
    ''' split.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim xTRAB = mTRABAJADOR
            Dim xCONCEPTOS = mCONCEPTOS
            Dim xPERIODO = mPERIODO

            Dim UMA As Double = IIf(xCONCEPTOS("18").AplicaUma = "SI",
                                    gPARAMS02.UMA_Diario,
                                    gPARAMS02.SalarioMinimoDf)

            ' Cap1 days at twice SueldoDiario take priority over Cap2 as a direct amount; with
            ' both at 0 the total is 0.
            If xCONCEPTOS("18").Capturado Then
                If xCONCEPTOS("18").Cap1 <> 0 Then
                    xCONCEPTOS("18").Total = xCONCEPTOS("18").Cap1 * xTRAB.SueldoDiario * 2
                ElseIf xCONCEPTOS("18").Cap2 <> 0 Then
                    xCONCEPTOS("18").Total = xCONCEPTOS("18").Cap2
                Else
                    xCONCEPTOS("18").Total = 0
                End If
            End If


            xCONCEPTOS("18").Exento = 0

            ' The 5- or 10-unit cap is chosen by Cap1 even when the total came from Cap2, so a
            ' capture with only Cap2 always gets the 5-unit cap.
            If xCONCEPTOS("18").Cap1 < 2 Then

                If xCONCEPTOS("18").Total / 2 > UMA * 5 Then
                    xCONCEPTOS("18").Exento = UMA * 5
                Else
                    xCONCEPTOS("18").Exento = xCONCEPTOS("18").Total / 2
                End If

            Else

                If xCONCEPTOS("18").Total / 2 > UMA * 10 Then
                    xCONCEPTOS("18").Exento = UMA * 10
                Else
                    xCONCEPTOS("18").Exento = xCONCEPTOS("18").Total / 2
                End If

            End If

            ' EX18 is assigned, replacing any amount p_10_HORAS_EXTRAS_ added.
            xCONCEPTOS("EX18").Total = xCONCEPTOS("18").Exento
            xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

End Class
