' Computes a worker's final settlement by filling the Total, Exento and Gravado fields of entries
' in a keyed concept collection, adding taxable remainders into the running "PGR1" (or "PGR2" for
' concept 30) and exempt amounts into "EXEN". ProcesarCalculoFiniquito drives a fixed order: day
' counts first, then earnings, then a fill-in pass for earnings still at zero, then totals, then
' deductions such as the tax in d_51_ISPT_ that read the accumulated "PGR1", and finally the net
' totals. Every step mutates the same collection, and many read values that earlier steps wrote,
' so the call order carries the logic. Limits come from GetSalarioMinimo_ and the global parameter
' object gPARAMS02. Each method catches its own exceptions and shows a message box, so one failed
' step does not stop the steps after it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_WELDETEC_fin
    Inherits CLS_WELDETEC


    ''' <summary>
    ''' Prices four overtime concepts and splits each into exempt and taxable parts. Concept 10 pays
    ''' double the hourly rate and concept 11 triple, where the hourly rate is the daily wage over
    ''' 8; concepts 17 and 18 pay twice the full daily wage per unit of Cap1. Concepts 10, 17 and 18
    ''' share one exemption ceiling, so each later concept may only use what the earlier ones left,
    ''' read back from EX10 and EX17. Concept 11 is always fully taxable.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim numEXTRA As Integer
            Dim salarioMaximo As Double
            Dim salarioMaximoExentoTabla As Double

            ' Zeroing EX10 matters even when concept 10 is not captured, because the 17 and 18
            ' branches subtract EX10 from the shared ceiling.
            CONCEPTOS.Item("10").Total = 0
            CONCEPTOS.Item("11").Total = 0
            CONCEPTOS.Item("EX10").Total = 0

            ' Cap1 of concept 10 sets the multiplier for every ceiling in this method, and it is
            ' read even when 10 is not captured: Cap1 = 6 gives 1 and Cap1 = 10 gives 2. Any value
            ' of 9 or more doubles the ceiling.
            numEXTRA = IIf(CONCEPTOS.Item("10").Cap1 < 9, 1, 2)
            '-------------------- HORAS EXTRAS --------------------------
            'HORAS EXTRAS AL CIEN
            If CONCEPTOS.Item("10").Capturado Then
                ' Ceiling = minimum wage × 5 × numEXTRA. With a minimum wage of 100 and numEXTRA
                ' 1, the ceiling is 500.
                salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                salarioMaximoExentoTabla = salarioMaximo * 5 * numEXTRA

                ' A daily wage of 400 with Cap1 = 6 gives 400 / 8 = 50 per hour, × 2 = 100, × 6 =
                ' 600.
                CONCEPTOS.Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * CONCEPTOS.Item("10").Cap1

                ' When the daily wage is at or below the minimum wage, the whole amount is exempt,
                ' Gravado is 0 and nothing is added to PGR1, however large the total is.
                If TRABAJADOR.SueldoDiario <= salarioMaximo Then 'los hacen exentas si el salario diario es menor a dos salarios minimos
                    CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento

                ElseIf CONCEPTOS.Item("10").Total / 2 <= salarioMaximoExentoTabla Then
                    ' Half the amount is exempt when that half fits under the ceiling. A total of
                    ' 600 has a half of 300, which is within 500, so EX10 = 300, PGR1 grows by 300
                    ' and Gravado is 300.
                    CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total / 2
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("10").Total / 2
                    CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total / 2
                    CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento

                Else
                    ' The half exceeds the ceiling, so only the ceiling is exempt. A total of 1200
                    ' has a half of 600, above 500, so EX10 = 500, PGR1 grows by 700 and Gravado
                    ' is 700.
                    CONCEPTOS.Item("EX10").Total = salarioMaximoExentoTabla
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("10").Total - salarioMaximoExentoTabla
                    CONCEPTOS.Item("10").Exento = salarioMaximoExentoTabla
                    CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                End If
            End If

            'HORAS EXTRAS AL TRIPLE (TODAS SON GRAVABLES)
            If CONCEPTOS.Item("11").Capturado Then
                ' Triple rate with no exemption: 400 / 8 × 3 × 4 hours = 600, all added to PGR1
                ' and all taxable.
                CONCEPTOS.Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS.Item("11").Cap1
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("11").Total
                CONCEPTOS.Item("11").Exento = 0
                CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento
            End If

            'Para semana laboral de cinco ( 2hr, 3hr, 7hr y 8hr )
            If CONCEPTOS.Item("17").Capturado Then
                ' The ceiling is recomputed with the same numEXTRA as concept 10, so concepts 10
                ' and 17 draw on one ceiling.
                salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                salarioMaximoExentoTabla = salarioMaximo * 5 * numEXTRA

                ' There is no division by 8 here. Cap1 is multiplied by twice the full daily wage,
                ' so Cap1 = 1 at 400 per day gives 800.
                CONCEPTOS.Item("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.Item("17").Cap1

                ' This uses the same test as concept 10. Whenever 10 took its full-exemption
                ' branch, 17 takes it too, so in the two branches below EX10 is always 0 or at
                ' most the ceiling.
                If TRABAJADOR.SueldoDiario <= salarioMaximo Then 'los hacen exentas si el salario diario es menor a dos salarios minimos
                    CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento

                ElseIf CONCEPTOS.Item("17").Total / 2 + CONCEPTOS.Item("EX10").Total <= salarioMaximoExentoTabla Then
                    ' The half-exempt test counts what concept 10 already used. With a ceiling of
                    ' 500, EX10 = 300 and a total of 800, the check is 400 + 300 = 700, which is
                    ' above 500, so the else branch runs.
                    CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total / 2
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("17").Total / 2
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total / 2
                    CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento

                Else
                    ' Only the rest of the ceiling is exempt. Continuing the example, EX17 = 500 −
                    ' 300 = 200, PGR1 grows by 600 and Gravado is 600.
                    CONCEPTOS.Item("EX17").Total = salarioMaximoExentoTabla - CONCEPTOS.Item("EX10").Total
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("17").Total - CONCEPTOS.Item("EX17").Total
                    CONCEPTOS.Item("17").Exento = salarioMaximoExentoTabla - CONCEPTOS.Item("EX10").Total
                    CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                End If
            End If

            'Para semana laboral de cinco ( 8hr )
            If CONCEPTOS.Item("18").Capturado Then
                ' Same ceiling again, now shared by concepts 10, 17 and 18.
                salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                salarioMaximoExentoTabla = salarioMaximo * 5 * numEXTRA

                ' Priced like concept 17: twice the daily wage per unit of Cap1.
                CONCEPTOS.Item("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.Item("18").Cap1

                ' The full-exemption rule matches concepts 10 and 17, so it turns on the daily
                ' wage alone.
                If TRABAJADOR.SueldoDiario <= salarioMaximo Then 'los hacen exentas si el salario diario es menor a dos salarios minimos
                    CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento

                ElseIf CONCEPTOS.Item("18").Total / 2 + CONCEPTOS.Item("EX10").Total + CONCEPTOS.Item("EX17").Total <= salarioMaximoExentoTabla Then
                    ' Half is exempt only if that half plus EX10 and EX17 still fits under the
                    ' shared ceiling.
                    CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total / 2
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("18").Total / 2
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                    CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento

                Else
                    ' The exempt part is what remains of the ceiling after EX10 and EX17. With a
                    ' ceiling of 500 and EX10 + EX17 = 500, EX18 is 0 and the whole of concept 18
                    ' goes to PGR1.
                    CONCEPTOS.Item("EX18").Total = salarioMaximoExentoTabla - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("18").Total - CONCEPTOS.Item("EX18").Total
                    CONCEPTOS.Item("18").Exento = salarioMaximoExentoTabla - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                    CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                End If
            End If

            ' EXEN is a running total that is added to, never reset here, so it holds the exempt
            ' amounts of every earning processed before and after this step.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX10").Total
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX17").Total
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX18").Total
        Catch ex As Exception
            ' On failure the exempt totals added above may be partial, and the caller carries on
            ' with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium in two modes. A nonzero Cap2 gives the count directly and skips
    ''' every exclusion check. A nonzero Cap1 is first checked against exclusion lists and rest
    ''' days. In both modes one minimum wage per counted day is exempt and any excess goes to PGR1.
    ''' </summary>
    Public Overrides Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim salarioMaximo As Double

            ' A concept marked captured with both Cap1 and Cap2 at zero enters here but no branch
            ' assigns anything, so the fields keep their previous values and EX19 is still added
            ' to EXEN below.
            If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Capturado Then

                If CONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' PrimaDominical is used directly as a multiplier, not divided by 100. Cap2 =
                    ' 2, a daily wage of 400 and a factor of 0.25 give 200.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                    ' The limit is the minimum wage × the count. With a minimum wage of 100 and a
                    ' count of 2 the limit is 200; a total of 200 is not above it, so everything
                    ' is exempt.
                    If CONCEPTOS.Item("19").Total > salarioMaximo * CONCEPTOS.Item("19").Cap2 Then
                        CONCEPTOS.Item("EX19").Total = salarioMaximo * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (salarioMaximo * CONCEPTOS.Item("19").Cap2)
                        CONCEPTOS.Item("19").Exento = salarioMaximo * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                ElseIf CONCEPTOS.Item("19").Cap1 <> 0 Then
                    ' InStr returns the position of the worker's code inside the parameter string,
                    ' and any nonzero position exits. A code that appears anywhere in that string,
                    ' even inside a longer code, counts as listed. Exiting here also skips the
                    ' EXEN addition at the end.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim()) Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim()) Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim()) Then Exit Function
                    ' A worker whose first or second rest day is "DOMINGO" gets nothing from the
                    ' Cap1 path. The comparison is exact after trimming, so case matters.
                    If TRABAJADOR.Descanso1.Trim() = "DOMINGO" Or TRABAJADOR.Descanso2.Trim() = "DOMINGO" Then Exit Function

                    ' Same pricing as the Cap2 path, with Cap1 as the count.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                    If CONCEPTOS.Item("19").Total > salarioMaximo * CONCEPTOS.Item("19").Cap1 Then

                        ' This is reached only for a negative Cap1. The total and the limit are
                        ' then both negative, and the whole negative total is recorded as exempt.
                        If CONCEPTOS.Item("19").Total < 0 Then
                            CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (salarioMaximo * CONCEPTOS.Item("19").Cap1)
                            CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        Else
                            ' Positive case above the limit. Cap1 = 3, a daily wage of 800 and a
                            ' factor of 0.25 give 600; with a minimum wage of 150 the limit is
                            ' 450, so EX19 = 450 and PGR1 grows by 150.
                            CONCEPTOS.Item("EX19").Total = salarioMaximo * CONCEPTOS.Item("19").Cap1
                            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("19").Total - (salarioMaximo * CONCEPTOS.Item("19").Cap1)
                            CONCEPTOS.Item("19").Exento = salarioMaximo * CONCEPTOS.Item("19").Cap1
                            CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                        End If
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
            ' This runs on every path that does not exit early, so EXEN receives whatever EX19
            ' currently holds, including a value no branch above wrote.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay. A captured concept takes Cap1 as a ready amount or Cap2
    ''' as days × the daily wage. Otherwise the days are prorated from the last anniversary of the
    ''' hire date to the termination date. Every result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim JJ1 As Double, Prestacion As Double, Prima As Double, pk As Integer, DevPrimaVac As Double
        Dim fechaPagos As Date

        Try

            ' Cap1 has priority over Cap2. If both are zero the total is zero, but the PGR1,
            ' Exento and Gravado updates below still run.
            If CONCEPTOS.Item("20A").Capturado Then
                If CONCEPTOS.Item("20A").Cap1 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap1
                ElseIf CONCEPTOS.Item("20A").Cap2 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap2 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS.Item("20A").Total = 0
                End If

                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("20A").Total
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
            Else

                ' fnUltimoAniversario measures from the current date. If its result falls after
                ' the termination date, one year is taken off so that the counting start is never
                ' after termination.
                fechaPagos = fnUltimoAniversario(TRABAJADOR.FechaIngreso)
                If TRABAJADOR.FechaBaja < fechaPagos Then fechaPagos = DateAdd(DateInterval.Year, -1, fechaPagos)

                ' Dias que se toman en cuenta para el progro
                pk = DateDiff(DateInterval.Day, fechaPagos, TRABAJADOR.FechaBaja) + 1
                ' Proporcion del año
                Prestacion = TRABAJADOR.PrestacionVacaciones / 365

                ' Earned days = annual vacation days / 365 × pk, where pk counts both end days.
                ' With 12 annual days and pk = 73, the result is 12 / 365 × 73 = 2.4 days.
                JJ1 = Prestacion * pk

                ' Money value of the earned days: 2.4 × a daily wage of 400 = 960.
                DevPrimaVac = JJ1 * TRABAJADOR.SueldoDiario

                ' Prima Vacacional
                Prima = (DevPrimaVac + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                ' Cap1 is overwritten with the earned days, so after this run it holds a day count
                ' and no longer a captured value.
                CONCEPTOS.Item("20A").Cap1 = JJ1
                CONCEPTOS.Item("20A").Total = DevPrimaVac
                ' The proportional vacation amount is entirely taxable, with nothing going to
                ' EXEN.
                CONCEPTOS.Item("PGR1").Total += DevPrimaVac
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the annual bonus. A captured Cap1 or Cap2 is used as the amount. Otherwise the
    ''' bonus is prorated from the later of the first day of the termination year and the hire date,
    ''' up to termination, after removing absence and incapacity days. Either way the exemption of
    ''' 30 minimum wages, less what was already exempted this year, is applied afterwards, and the
    ''' taxable excess goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Prestacion As Double
        Dim dias As Integer
        Dim XX As Double
        Dim Fecha2 As Date
        Dim nAusentismos As Integer
        Dim nINCAPACIDADES As Integer
        Dim TotalAguinaldo As Double
        '18-04-2014 AJUSTE POR AGUINALDO PROPORCIONAL EN PARTIDO PRIMERA QUINCENA
        Try
            ' In the captured branch Cap1 and Cap2 both mean an amount. There is no days × wage
            ' option as other concepts have.
            If mCONCEPTOS.Item("30").Capturado Then

                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else

                ' The count starts on 1 January of the termination date's year.
                Fecha2 = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)

                ' Someone hired during the termination year is counted from the hire date instead
                ' of the first day of the year.
                If mTRABAJADOR.FechaIngreso >= Fecha2 Then
                    Fecha2 = mTRABAJADOR.FechaIngreso
                End If

                '----------------------------------------------------------------------
                'Calcular los dias de ausentismo ( '1' se cuenta solo con F, X, P o S )
                '----------------------------------------------------------------------
                nAusentismos = 0
                ' Both counters start at zero, so a missing table reduces nothing.
                nINCAPACIDADES = 0
                ' Each table row returned is treated as one absent day.
                Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                If Not dtAusentismos Is Nothing Then
                    ' DataTable.Select takes #MM/dd/yyyy# literals for date columns. Only types F,
                    ' P, X and S reduce the bonus; other absence types still count as worked days.
                    Dim sFiltro = "(fecha_ausentismo>=#" & Format(Fecha2, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    Dim adrAusentismos As DataRow() = dtAusentismos.Select(sFiltro)
                    nAusentismos = adrAusentismos.Length
                End If
                '------------------------------------------
                'Calcular los dias de incapacidades
                '------------------------------------------
                If dbINCAPACIDADESxTIPO Is Nothing = False Then
                    ' This filters the global incapacity table on the worker's key and on the same
                    ' date bounds. Each matching row removes one day.
                    Dim sFiltro2 = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(Fecha2, "dd/MM/yyyy") & "' and fecha<='" & Format(mTRABAJADOR.FechaBaja, "dd/MM/yyyy") & "')"
                    Dim dv2 = dbINCAPACIDADESxTIPO.Select(sFiltro2)
                    nINCAPACIDADES = dv2.Length
                End If


                ' DateDiff returns the days between the two dates excluding the start day, which
                ' is added back below.
                dias = DateDiff(DateInterval.Day, Fecha2, mTRABAJADOR.FechaBaja)

                ' Example: start on the first day of the year and terminate 99 days later, giving
                ' a DateDiff of 99. Subtracting 4 absent days leaves 95, and the step below makes
                ' it 96.
                dias = dias - (nAusentismos + nINCAPACIDADES)


                ' The +1 makes the count include both ends. A termination date before the start
                ' date forces 0 days, whatever the subtraction produced.
                If mTRABAJADOR.FechaBaja >= Fecha2 Then
                    dias = dias + 1
                Else
                    dias = 0
                End If

                ' With 15 annual bonus days and 96 counted days: 15 / 365 × 96 = 3.945 days, × a
                ' daily wage of 400 = 1578.08.
                Prestacion = (mTRABAJADOR.PrestacionAguinaldo / 365)
                XX = dias

                TotalAguinaldo = Prestacion * XX * mTRABAJADOR.SueldoDiario
                ' Cap1 keeps the earned days, so the captured value it may have held is replaced.
                mCONCEPTOS.Item("30").Cap1 = Prestacion * XX

                mCONCEPTOS.Item("30").Total = TotalAguinaldo
            End If

            Dim dblSalarioMinimoExento As Double
            ' Exempt room = 30 minimum wages minus the exempt bonus already accumulated this year.
            ' With a minimum wage of 100 and 1000 already exempted, the room is 3000 − 1000 =
            ' 2000.
            dblSalarioMinimoExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            dblSalarioMinimoExento -= mANUALES.Item("EX30").AcumuladoAnual
            ' Flooring at zero keeps the exempt amount from going negative once earlier payments
            ' have used up the yearly room.
            dblSalarioMinimoExento = IIf(dblSalarioMinimoExento < 0, 0, dblSalarioMinimoExento)

            ' Continuing the example, 1578.08 fits inside 2000 and is fully exempt. A bonus of
            ' 2500 would give EX30 = 2000 and add 500 to PGR2.
            If mCONCEPTOS.Item("30").Total > dblSalarioMinimoExento Then
                mCONCEPTOS.Item("EX30").Total = dblSalarioMinimoExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = dblSalarioMinimoExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch EX30 equals Total, so PGR2 grows by zero.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    '20-Abr-2015: Se crea la funcion para calcular los conceptos de finiquito

    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Sets only the amount and Cap1 of concept 32; its exempt/taxable split is made later by
        ' c_EXENTOS_INDEMNIZACION_. A captured Cap1 counts days × the daily wage and Cap2 is an
        ' amount. Otherwise the settlement record supplies a fixed amount, or months, or days,
        ' checked in that order. If all three are zero nothing is written and Total keeps its
        ' earlier value.
        Try
            If mCONCEPTOS.Item("32").Capturado Then
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                Else
                    mCONCEPTOS.Item("32").Total = 0
                End If
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' Cap1 gets the days that the fixed amount is worth: 12000 / a daily wage of
                    ' 400 = 30 days.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' A month counts as 30 days: 3 months gives Cap1 = 90 and, at 400 per day, a
                    ' total of 36000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    ' A day count is used directly. Note the field is spelled IndeminizacionDias
                    ' on the settlement object.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Mirror of p_32_GRATIFICACION_RETIRO_ for concept 32A, driven by the Antiguedad fields of
        ' the settlement record in the same priority: amount, then months × 30, then days. With
        ' all three at zero, 32A keeps its previous total, and the exempt split is again left to
        ' c_EXENTOS_INDEMNIZACION_.
        Try
            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' 9000 / a daily wage of 300 stores 30 days in Cap1 and 9000 as Total.
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    ' Two months at 300 per day give Cap1 = 60 and a total of 18000.
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium with the daily wage capped at twice the minimum wage. The
    ''' captured path multiplies Cap1 by that capped wage, or takes Cap2 as an amount. The computed
    ''' path multiplies the capped wage by the settlement's PrimaAntiguedad and by the worker's
    ''' Antiguedad. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        Dim salarioMaximo As Double

        Try
            salarioMaximo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A daily wage of 500 against a minimum wage of 200 exceeds 400, so 400 is
                    ' used. Cap1 = 10 then gives 4000.
                    If mTRABAJADOR.SueldoDiario > salarioMaximo * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (salarioMaximo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Computed path: the capped wage × PrimaAntiguedad × Antiguedad. At 400 × 12 × 5
                ' this is 24000, and Cap1 records 12.
                If mTRABAJADOR.SueldoDiario > salarioMaximo * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = salarioMaximo * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings-fund balance as a fully exempt amount. A captured value
    ''' replaces the balance. Otherwise the stored balance under key "54" plus the current total of
    ''' concept 42 becomes the payment. EX44 mirrors the concept's Exento, and
    ''' p_44A_LiquidacionFondoAhorroEmpresa later overwrites EX44 with both funds combined.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            CONCEPTO = mCONCEPTOS.Item("44")
            If CONCEPTO.Capturado Then
                ' The first nonzero capture field wins: Cap1, then Cap2, then Cap3.
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                ' Exento is increased, not assigned, so any exempt value already on the concept
                ' remains part of it.
                CONCEPTO.Exento += CONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento
            Else
                ' When no "54" balance exists, Total and Exento are not reset, and the addition of
                ' concept 42 below builds on their previous values.
                If Not mSALDOS.Item("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                ' Concept 42 must already be computed; the driver runs p_42_FONDO_AHORRO_
                ' immediately before this step.
                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company-side counterpart of p_44_LiquidacionFondoAhorroTrabajador, using balance "54A",
    ''' again adding concept 42 and keeping everything exempt. The final EX44 is 44.Exento +
    ''' 44A.Exento, so this must run after p_44; the driver calls them in that order.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            CONCEPTO = mCONCEPTOS.Item("44A")
            ' Captured values follow the same Cap1, Cap2, Cap3 priority as concept 44.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento += CONCEPTO.Total
                ' This writes the same EX44 slot as p_44, adding the exempt part of 44 to that
                ' of 44A.
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("44").Exento + CONCEPTO.Exento
            Else
                ' A missing "54A" balance leaves the earlier Total and Exento in place before
                ' concept 42 is added.
                If Not mSALDOS.Item("54A") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                ' Concept 42 is added here as well as in concept 44, so its amount appears in both
                ' payouts.
                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("44").Exento + CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the grocery vouchers: a monthly amount chosen by worker type, prorated by days over
    ''' the length of the month in which the period starts, capped at one full month, and rounded to
    ''' whole units. The exempt part is the smaller of the voucher and one minimum wage per counted
    ''' day. It is written to EX49 and added to EXEN, and the rest goes to PGR1.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim dias As Double
        Dim diasDeMes As Double
        Dim salarioMaximo As Double
        Dim salarioMaximoExentoTabla As Double
        Dim salarioMinimoExentoPorMes As Double
        Dim salarioMaximoExentoTablaAUX As Double
        Dim ValeDespensa As Double
        Dim VacacionesN1 As Double

        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' The day count includes DVIG and DVAC carried on the worker from the previous period,
            ' along with the current DVIG, DVAC and DPEND.
            dias = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + TRABAJADOR.DVIG_anterior + TRABAJADOR.DVAC_anterior + CONCEPTOS.Item("DPEND").Total
            ' The minimum wage obtained here also sets the exemption limit further down.
            salarioMaximo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            salarioMinimoExentoPorMes = salarioMaximo * 15.2
            salarioMinimoExentoPorMes = Math.Round(salarioMinimoExentoPorMes, 0)

            ' A captured concept with Cap1 at zero produces a zero voucher, but the exemption step
            ' below still runs with the day count computed above.
            If CONCEPTOS.Item("45").Capturado Then
                If CONCEPTOS.Item("45").Cap1 <> 0 Then
                    ValeDespensa = CONCEPTOS.Item("45").Cap1
                Else
                    ValeDespensa = 0
                End If

            Else
                ' For a hire ("A") or re-entry ("R") dated inside the period, the day count is
                ' replaced by the days from that date to the period end, both ends included. A
                ' movement on the 10th with the period ending on the 15th gives 6.
                If (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And (TRABAJADOR.FechaUltimoMov >= PERIODO.FechaInicial And TRABAJADOR.FechaUltimoMov <= PERIODO.FechaFinal) Then
                    dias = DateDiff(DateInterval.DayOfYear, TRABAJADOR.FechaUltimoMov, PERIODO.FechaFinal) + 1
                End If

                'TIPO DE TRABAJADOR
                'TABLA DE PARAMETROS.. VALES DE DESPENSA PARAMETROS
                If TRABAJADOR.TipoTrabajador.Trim() = "SA" Or TRABAJADOR.TipoTrabajador.Trim() = "SB" Then
                    'VALES DE DESPENSA SINDICALIZADOS
                    VacacionesN1 = gPARAMS02.ValesDespensaSc
                    '22-JUN-2010: SE PONE EL AÑO EN EL CALCULO DE LOS DIAS DE UN AÑO
                    diasDeMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Prorating: a monthly amount of 900 in a 30-day month with 15 days gives 450;
                    ' 40 days would give 1200, which the cap reduces to 900.
                    ValeDespensa = VacacionesN1 / diasDeMes * dias

                    If ValeDespensa > VacacionesN1 Then  'Si los dias son mas de un mes el vale de despensa solo se le paga uno al mes
                        ValeDespensa = VacacionesN1
                    End If
                Else
                    'VALES DE DESPENSA CONFIANZA
                    VacacionesN1 = gPARAMS02.ValesDespensaCc
                    '22-JUN-2010: SE PONE EL AÑO EN EL CALCULO DE LOS DIAS DE UN AÑO
                    diasDeMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ValeDespensa = VacacionesN1 / diasDeMes * dias
                    If ValeDespensa > VacacionesN1 Then 'Si los dias son mas de un mes el vale de despensa solo se le paga uno al mes
                        ValeDespensa = VacacionesN1
                    End If
                End If
            End If

            ' A fraction strictly above 0.5 rounds up; 0.5 or less is dropped. 450.6 becomes 451,
            ' while 450.5 becomes 450.
            If (ValeDespensa - Decimal.Truncate(ValeDespensa)) > 0.5 Then
                ValeDespensa = Decimal.Truncate(ValeDespensa) + 1
            Else
                ValeDespensa = Decimal.Truncate(ValeDespensa)
            End If
            CONCEPTOS.Item("45").Total = ValeDespensa

            ' Exempt limit = minimum wage × counted days. A minimum wage of 100 × 15 days gives
            ' 1500.
            salarioMaximoExentoTabla = salarioMaximo * dias

            ' The exempt part is the smaller value. A voucher of 450 against a limit of 1500 is
            ' fully exempt, so EX49 = 450 and PGR1 grows by zero.
            salarioMaximoExentoTablaAUX = IIf(CONCEPTOS.Item("45").Total <= salarioMaximoExentoTabla, CONCEPTOS.Item("45").Total, salarioMaximoExentoTabla)

            CONCEPTOS.Item("EX49").Total = salarioMaximoExentoTablaAUX

            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
            ' Only the part above the limit is taxable and added to PGR1.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("45").Exento = salarioMaximoExentoTablaAUX
            CONCEPTOS.Item("45").Gravado = CONCEPTOS.Item("45").Total - CONCEPTOS.Item("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the exchange-rate difference from Cap1 when captured. Whether captured or not, the
    ''' current Total is added to PGR1 in full and marked fully taxable.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("70").Capturado Then
                CONCEPTOS.Item("70").Total = CONCEPTOS.Item("70").Cap1
            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("70").Total
            CONCEPTOS.Item("70").Exento = 0
            CONCEPTOS.Item("70").Gravado = CONCEPTOS.Item("70").Total - CONCEPTOS.Item("70").Exento
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's income tax. A captured 51 or 51A keeps the entered amount. Otherwise
    ''' PGR1 is turned into a monthly-equivalent income, the tax table is looked up, and the monthly
    ''' tax is scaled back to the days worked. Outside the first period of the month the
    ''' month-to-date income, days and tax from ANUALES are folded in and the tax already withheld
    ''' is subtracted. A captured IMP1 then overrides the computed IMP1.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim dias As Double
        Dim salario As Double
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim ISRMensual As Double
        Dim tabla As CLS_TABLAS_IMPUESTOS
        Dim PorcentajeExcedido As Double
        Dim ISRDelMes As Double
        Dim Dias_mensuales As Double
        Dim zTRABAJADOR As CLS_TRABAJADORc

        Try
            zTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            ' A captured 51 with Cap1 at zero leaves its Total untouched, and the calculation
            ' below is skipped.
            If CONCEPTOS.Item("51").Capturado Then
                If CONCEPTOS.Item("51").Cap1 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                End If
            Else
                ' When 51A is captured the whole calculation is skipped, so 51 keeps whatever
                ' value it had.
                If CONCEPTOS.Item("51A").Capturado Then
                    If Not CONCEPTOS.Item("51A").Cap1 = 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                    End If
                Else
                    ' Obtener el Sueldo Mensual
                    dias = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total
                    ' Days already taken into account earlier in the same month, read from the
                    ' month-to-date accumulations.
                    Dias_mensuales = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual

                    ' First period of the month: 30.4166 converts the income to a month. 6000 over
                    ' 15 days gives 6000 / 15 × 30.4166 = 12166.64. With no days the raw amount is
                    ' used.
                    If PERIODO.IsMesInicio Then
                        If dias > 0 Then
                            salario = CONCEPTOS.Item("PGR1").Total / dias * 30.4166
                        Else
                            salario = CONCEPTOS.Item("PGR1").Total
                        End If
                    Else
                        If (dias + Dias_mensuales) > 0 Then
                            ' Later periods combine this period with the month so far. 6000 + 6000
                            ' over 15 + 15 days gives the same 12166.64.
                            salario = (CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual) /
                                      (dias + Dias_mensuales) * 30.4166
                        Else
                            salario = CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual
                        End If
                    End If

                    ' A captured PGR1 replaces the accumulated value. The salary is then based on
                    ' the current days only, with no month-to-date amounts; with no days it is
                    ' the captured amount as is, as above.
                    If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                        If dias > 0 Then salario = CONCEPTOS.Item("PGR1").Total / dias * 30.4166 Else salario = CONCEPTOS.Item("PGR1").Total
                    ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                        If dias > 0 Then salario = CONCEPTOS.Item("PGR1").Total / dias * 30.4166 Else salario = CONCEPTOS.Item("PGR1").Total
                    ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                        If dias > 0 Then salario = CONCEPTOS.Item("PGR1").Total / dias * 30.4166 Else salario = CONCEPTOS.Item("PGR1").Total
                    End If

                    ' The bracket is chosen by the monthly-equivalent income.
                    tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(salario)

                    LimiteInferior = tabla.LimiteInferior
                    CuotaFija = tabla.CuotaFija
                    Excedente = tabla.Excedente
                    ' Excedente is stored as a percentage: 20 becomes 0.20.
                    PorcentajeExcedido = Excedente / 100  'EXCEDENTE EN PORCENTAJE

                    ' With a lower limit of 10000, a fixed amount of 1000 and 20%: (12166.64 −
                    ' 10000) × 0.20 + 1000 = 1433.33.
                    ISRMensual = (salario - LimiteInferior) * PorcentajeExcedido + CuotaFija

                    If PERIODO.IsMesInicio Then
                        If dias > 0 Then
                            ' The monthly tax is scaled to the period's days: 1433.33 / 30.4166 ×
                            ' 15 = 706.85. With no days the full monthly tax is kept.
                            ISRMensual = ISRMensual / 30.4166 * dias
                        End If
                        CONCEPTOS.Item("IMP1").Total = ISRMensual
                    Else
                        If (dias + Dias_mensuales) > 0 Then
                            ISRMensual = ISRMensual / 30.4166 * (dias + Dias_mensuales)
                        End If
                        ' Later period: 1433.33 / 30.4166 × 30 = 1413.70, minus the 706.85
                        ' withheld earlier in the month, leaves 706.85 for this period.
                        CONCEPTOS.Item("IMP1").Total = ISRMensual - ANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    ISRDelMes = CONCEPTOS.Item("IMP1").Total

                    ' A zero or negative result charges no tax here, and 51A is set to zero in
                    ' both cases.
                    If ISRDelMes > 0 Then
                        CONCEPTOS.Item("51").Total = ISRDelMes
                        CONCEPTOS.Item("51A").Total = 0
                    Else
                        CONCEPTOS.Item("51").Total = 0
                        CONCEPTOS.Item("51A").Total = 0
                    End If
                End If
            End If

            ' A captured IMP1 only replaces IMP1's Total; concept 51 keeps the value set above.
            If CONCEPTOS.Item("IMP1").Capturado Then
                If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                ElseIf CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2
                ElseIf CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & zTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds extra tax for lump-sum earnings 30, 21 and 04A when each is flagged with Reglamento 86.
    ''' Each lump sum's taxable part is spread to a monthly share, taxable / 365 × 30.4. The tax is
    ''' computed on the monthly salary alone and on the salary plus that share, and the difference
    ''' divided by the share gives a rate. That rate times the whole taxable part is the concept's
    ''' tax, and all three results are added onto concept 51.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual As Double
        Dim AguinaldoGravable As Double
        Dim AguinaldoPrestacion As Double
        Dim PrimaVacGravable As Double
        Dim PrimaVacPrestacion As Double
        Dim PrimaAntGravable As Double
        Dim PrimaAntPrestacion As Double
        Dim Diferencia As Double
        Dim Tasa As Double
        Dim AguinaldoISPT As Double
        Dim PrimaVacISPT As Double
        Dim PrimaAntISPT As Double
        Dim IMP1 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim IMP2 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim IMP3 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim SueldoMensualGravable30AguinaldoGravable As Double
        Dim SueldoMensualGravable30PrimaVacGravable As Double
        Dim SueldoMensualGravable30PrimaAntGravable As Double

        Try
            CONCEPTOS = mCONCEPTOS
            ' The month is the one containing the period's first day. A daily wage of 400 in a
            ' 31-day month gives 12400.
            Dim DiasPorMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoMensual = mTRABAJADOR.SueldoDiario * DiasPorMes

            'Calculo del sueldo mensual gravado
            IMP1.CalculoReglamento113_(SueldoMensual)

            'CALCULO DE AGUINALDO
            If CONCEPTOS.Item("30").Reglamento = 86 Then
                ' Only the part that p_30_AGUINALDO_ left taxable is taxed here.
                AguinaldoGravable = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                ' A taxable part of 3650 gives a monthly share of 3650 / 365 × 30.4 = 304. A tax
                ' increase of 60.8 gives a rate of 0.2, and the concept's tax is 3650 × 0.2 = 730.
                AguinaldoPrestacion = AguinaldoGravable / 365 * 30.4

                'sueldo mensual gravado mas prestacion
                SueldoMensualGravable30AguinaldoGravable = SueldoMensual + AguinaldoPrestacion
                IMP2.CalculoReglamento113_(SueldoMensualGravable30AguinaldoGravable)

                'el nuevo isr mensual menos el antiguo isr mensual
                Diferencia = IMP2.ISPT - IMP1.ISPT
                ' This guard avoids dividing by zero when nothing is taxable.
                If AguinaldoPrestacion <> 0 Then
                    Tasa = Diferencia / AguinaldoPrestacion
                    AguinaldoISPT = AguinaldoGravable * Tasa
                Else
                    AguinaldoISPT = 0
                End If
            Else
                AguinaldoISPT = 0
            End If

            'PRIMA VACACIONAL
            If CONCEPTOS.Item("21").Reglamento = 86 Then
                ' Uses concept 21 and its exempt EX21, both set by
                ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ earlier in the driver.
                PrimaVacGravable = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
                PrimaVacPrestacion = PrimaVacGravable / 365 * 30.4

                'sueldo mensual gravado mas prestacion
                SueldoMensualGravable30PrimaVacGravable = SueldoMensual + PrimaVacPrestacion
                IMP3.CalculoReglamento113_(SueldoMensualGravable30PrimaVacGravable)

                'el nuevo isr mensual menos el antiguo isr mensual
                Diferencia = IMP3.ISPT - IMP1.ISPT
                If PrimaVacPrestacion <> 0 Then
                    Tasa = Diferencia / PrimaVacPrestacion
                    PrimaVacISPT = PrimaVacGravable * Tasa
                Else
                    PrimaVacISPT = 0
                End If
            Else
                PrimaVacISPT = 0
            End If


            'PRIMA ANTIGUEDAD
            If CONCEPTOS.Item("04A").Reglamento = 86 Then
                ' For 04A the whole Total is treated as taxable; no exempt amount is subtracted.
                PrimaAntGravable = CONCEPTOS.Item("04A").Total
                PrimaAntPrestacion = PrimaAntGravable / 365 * 30.4

                'sueldo mensual gravado mas prestacion
                SueldoMensualGravable30PrimaAntGravable = SueldoMensual + PrimaAntPrestacion
                ' IMP3 is recalculated here, so its earlier result for concept 21 is replaced; the
                ' concept 21 tax was already stored in PrimaVacISPT.
                IMP3.CalculoReglamento113_(SueldoMensualGravable30PrimaAntGravable)

                'el nuevo isr mensual menos el antiguo isr mensual
                Diferencia = IMP3.ISPT - IMP1.ISPT
                If PrimaAntPrestacion <> 0 Then
                    Tasa = Diferencia / PrimaAntPrestacion
                    PrimaAntISPT = PrimaAntGravable * Tasa
                Else
                    PrimaAntISPT = 0
                End If
            Else
                PrimaAntISPT = 0
            End If

            ' Concept 51 is increased, not assigned, so this must run after d_51_ISPT_ has set the
            ' base tax; the driver calls it directly after.
            CONCEPTOS.Item("51").Total += AguinaldoISPT + PrimaVacISPT + PrimaAntISPT

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the amount in PGR3 at the worker's effective monthly rate: the tax on the monthly
    ''' salary divided by that salary. The result is added onto concept 51. Nothing is added when
    ''' the salary's tax is zero or less.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual As Double
        Dim Factor As Double = 0
        Dim PTU As Double
        Dim PTU_ISPT As Double
        Dim IMP As CLS_IMPUESTOS = New CLS_IMPUESTOS()

        Try
            CONCEPTOS = mCONCEPTOS
            Dim DiasPorMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SueldoMensual = mTRABAJADOR.SueldoDiario * DiasPorMes

            'Calculo del sueldo mensual gravado a 30 dias
            IMP.CalculoReglamento113_(SueldoMensual)

            'CALCULO PTU
            If IMP.ISPT > 0 Then
                ' A salary of 12400 with a tax of 1240 gives a factor of 0.1. A PGR3 of 5000 then
                ' adds 500 to concept 51.
                Factor = IMP.ISPT / SueldoMensual
                PTU = CONCEPTOS.Item("PGR3").Total
                PTU_ISPT = PTU * Factor
                CONCEPTOS.Item("51").Total += PTU_ISPT
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-fund return in concept 54B. When the concept is captured, Cap1 is used even
    ''' if it is zero, and Cap2 or Cap3 count only for uncaptured entries. Otherwise the amount is
    ''' twice the fund contributions so far this year, minus the 54B amounts already returned this
    ''' year, plus twice the current period's 54, plus any captured 54C.
    ''' </summary>
    Public Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            If CONCEPTOS.Item("54B").Cap1 <> 0 Or CONCEPTOS.Item("54B").Capturado Then
                CONCEPTOS.Item("54B").Total = CONCEPTOS.Item("54B").Cap1
            ElseIf CONCEPTOS.Item("54B").Cap2 <> 0 Then
                CONCEPTOS.Item("54B").Total = CONCEPTOS.Item("54B").Cap2
            ElseIf CONCEPTOS.Item("54B").Cap3 <> 0 Then
                CONCEPTOS.Item("54B").Total = CONCEPTOS.Item("54B").Cap3
            Else
                ' With an annual 54 of 3000 and an annual 54B of 1000: 6000 − 1000 = 5000.
                CONCEPTOS.Item("54B").Total = ANUALES.Item("54").AcumuladoAnual * 2 - ANUALES.Item("54B").AcumuladoAnual

                CONCEPTO = CONCEPTOS.Item("54B")
                ' Adding twice the current 54 of 200 brings the total to 5400; CONCEPTO refers to
                ' the same 54B entry.
                CONCEPTO.Total += CONCEPTOS.Item("54").Total * 2

                ' A captured 54C adds its first nonzero capture field on top.
                If CONCEPTOS.Item("54C").Capturado Then
                    If CONCEPTOS.Item("54C").Cap1 <> 0 Then
                        CONCEPTO.Total += CONCEPTOS.Item("54C").Cap1
                    ElseIf CONCEPTOS.Item("54C").Cap2 <> 0 Then
                        CONCEPTO.Total += CONCEPTOS.Item("54C").Cap2
                    ElseIf CONCEPTOS.Item("54C").Cap3 <> 0 Then
                        CONCEPTO.Total += CONCEPTOS.Item("54C").Cap3
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept changes the union fee here: Cap1 if nonzero, otherwise zero. An
    ''' uncaptured 58 keeps its Total. The driver calls this only when PERC is above zero.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("58").Capturado Then
                If CONCEPTOS.Item("58").Cap1 <> 0 Then
                    CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
                Else
                    CONCEPTOS.Item("58").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 60 takes its first nonzero capture field. If all three are zero, or the concept
    ''' is not captured, Total is left as it was.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            If CONCEPTOS.Item("60").Capturado Then
                If CONCEPTOS.Item("60").Cap1 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap1
                ElseIf CONCEPTOS.Item("60").Cap2 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap2
                ElseIf CONCEPTOS.Item("60").Cap3 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund return in concept 71 with the same capture rules as
    ''' d_54B_DEVOLUCION_FONDO_AHORRO_. The computed amount is twice the annual 54, plus the annual
    ''' 71, plus twice the current 54, plus the annual 44 and 44A. Unlike 54B, the amounts already
    ''' returned are added, not subtracted.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Dim ACUMULADOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ACUMULADOS = mACUMULADOS

            ' A captured 71 uses Cap1 even when it is zero.
            If CONCEPTOS.Item("71").Cap1 <> 0 Or CONCEPTOS.Item("71").Capturado Then
                CONCEPTOS.Item("71").Total = CONCEPTOS.Item("71").Cap1
            ElseIf CONCEPTOS.Item("71").Cap2 <> 0 Then
                CONCEPTOS.Item("71").Total = CONCEPTOS.Item("71").Cap2
            ElseIf CONCEPTOS.Item("71").Cap3 <> 0 Then
                CONCEPTOS.Item("71").Total = CONCEPTOS.Item("71").Cap3
            Else
                ' With an annual 54 of 3000 and an annual 71 of 500 the start is 6500; the current
                ' 54 and the annual 44 and 44A are added after it.
                CONCEPTOS.Item("71").Total = ACUMULADOS.Item("54").AcumuladoAnual * 2 + ACUMULADOS.Item("71").AcumuladoAnual

                CONCEPTO = CONCEPTOS.Item("71")
                CONCEPTO.Total += CONCEPTOS.Item("54").Total * 2
                CONCEPTO.Total += ACUMULADOS.Item("44").AcumuladoAnual + ACUMULADOS.Item("44A").AcumuladoAnual
            End If

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Calcula Dias X Ausentismo para restarlos a los Días Trabajados

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' Counts the period's absence days into DAUS from three sources: two absence helpers and
        ' rows of type 'O' in gdtFALTAS. When there is at least one absence, a sixth of a day per
        ' absence (0.1666 each) is taken off DVIG and also counted in DAUS. DVIG must already be
        ' set; the driver computes it just before this step.
        Dim PERIODO As CLS_PERIODO
        Dim FALTAS As Double
        Dim FALTAS21 As Double
        Dim nIncapacPagadas As Integer = 0
        Dim Filtro2 As String, adrs2() As DataRow
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Both helpers get the worker's key and the period bounds; their two results are added
            ' together below.
            FALTAS = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(TRABAJADOR.Clave, PERIODO.FechaInicial, PERIODO.FechaFinal)
            FALTAS21 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(TRABAJADOR.Clave, PERIODO.FechaInicial, PERIODO.FechaFinal)
            '07-Ene-2010: SE CALCULA LA SUMATORIA DE LAS OMISIONES PARA AGREGARLAS AL ACUMULADO DE INASISTENCIAS
            Filtro2 = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(PERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            ' Each row of type 'O' for this worker inside the period adds one to DAUS.
            adrs2 = gdtFALTAS.Select(Filtro2)
            nIncapacPagadas = adrs2.Length

            If FALTAS >= 1 Then
                ' Faltas dividido la prima 1/6 del salario percibido
                Dim dblFaltasPrima As Double
                ' Two absences give 2 × 0.1666 = 0.3332 days taken off DVIG.
                dblFaltasPrima = FALTAS * 0.1666
                CONCEPTOS.Item("DVIG").Total -= dblFaltasPrima
                ' 20160404: se cuenta los check list
                CONCEPTOS.Item("DAUS").Total = FALTAS21 + FALTAS + dblFaltasPrima + nIncapacPagadas
            Else
                ' Below one absence no fraction is taken off DVIG; DAUS is just the sum of the
                ' counts.
                CONCEPTOS.Item("DAUS").Total = FALTAS21 + FALTAS + nIncapacPagadas
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits the exemption of concepts 32, 32A and 33 from one shared ceiling: the parameter
        ' minimum wage SalarioMinimoDf × 90 × whole years of seniority. The ceiling is filled in
        ' order, first 32, then 32A, then 33. Each concept's exempt part is written to its EX
        ' entry and to its Exento, and the rest becomes Gravado. This must run after all three
        ' totals are set.
        Dim dbl20Dias As Double
        Dim dblPrimaAntig30Dias As Double
        Dim dblIndemnizacion90Dias As Double
        Dim dblTotal As Double
        Dim dbl32 As Double
        Dim dbl32A As Double
        Dim dbl33 As Double
        Dim nAntig As Integer
        Dim SalarioMinimoZL As Double
        Dim SalarioMinimo90x As Double
        Dim XX32, XX32A, XX33 As Double

        Try
            ' Math.Round uses banker's rounding by default: 2.5 years round to 2 and 3.5 to 4.
            nAntig = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            SalarioMinimoZL = gPARAMS02.SalarioMinimoDf
            ' A minimum wage of 100 and 5 years give a ceiling of 100 × 90 × 5 = 45000.
            SalarioMinimo90x = SalarioMinimoZL * 90 * nAntig
            dbl20Dias = mCONCEPTOS("32").Total
            dblPrimaAntig30Dias = mCONCEPTOS("32A").Total
            dblIndemnizacion90Dias = mCONCEPTOS("33").Total
            ' This sum and the three amounts below read the same Totals under different variable
            ' names.
            dblTotal = dbl20Dias + dblPrimaAntig30Dias + dblIndemnizacion90Dias
            dbl32 = mCONCEPTOS("32").Total
            dbl32A = mCONCEPTOS("32A").Total
            dbl33 = mCONCEPTOS("33").Total

            XX32 = 0
            XX32A = 0
            XX33 = 0

            If dblTotal > 0 Then
                ' A combined total within the ceiling makes all three amounts fully exempt.
                If dblTotal <= SalarioMinimo90x Then
                    XX32 = dbl32
                    XX32A = dbl32A
                    XX33 = dbl33
                Else
                    If dbl32 >= SalarioMinimo90x Then
                        ' Concept 32 alone fills the ceiling, so 32A and 33 keep an exempt amount
                        ' of zero.
                        XX32 = SalarioMinimo90x
                    Else
                        XX32 = dbl32

                        If dbl32A >= SalarioMinimo90x - XX32 Then
                            ' Example: 32 = 30000, 32A = 20000, 33 = 10000 against 45000. 32 takes
                            ' 30000, 32A gets the remaining 15000 and 33 gets 0.
                            XX32A = SalarioMinimo90x - XX32
                        Else
                            XX32A = dbl32A

                            If dbl33 >= SalarioMinimo90x - XX32 - XX32A Then
                                ' Concept 33 receives only what 32 and 32A left of the ceiling.
                                XX33 = SalarioMinimo90x - XX32 - XX32A
                            Else
                                XX33 = dbl33
                            End If
                        End If
                    End If
                End If
            Else
                ' A zero or negative combined total exempts nothing, so each Gravado equals its
                ' Total.
                XX32 = 0
                XX32A = 0
                XX33 = 0
            End If
            mCONCEPTOS("EX32").Total = XX32
            mCONCEPTOS("EX32A").Total = XX32A
            mCONCEPTOS("EX33").Total = XX33
            mCONCEPTOS("32").Exento = XX32
            mCONCEPTOS("32A").Exento = XX32A
            mCONCEPTOS("33").Exento = XX33
            ' Continuing the example, the taxable parts are 0, 5000 and 10000.
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' FINI = PERC − DEDU only for the payment type "EFECTIVO", compared after trimming and
            ' upper-casing; for any other type FINI is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONCEPTOS = mCONCEPTOS
                CONCEPTOS.Item("FINI").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' Covers payment types "TARJETA" and "CHEQUE". Together with
            ' c_TOTA_FINI_NOMINA_EN_EFECTIVO_ this sets FINI for three payment types and leaves it
            ' unchanged for any other.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONCEPTOS = mCONCEPTOS
                CONCEPTOS.Item("FINI").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    '26-ENE-2016
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal Operacion As String)

        ' Fill-in pass over every earning concept (TipoConcepto "P") whose Total is still zero
        ' after the specific calculators have run. A captured entry takes its first nonzero
        ' capture field. Every such concept then gets Exento 0, and Gravado equals Total only when
        ' ClaseCon is exactly "NORMAL". Concepts with a nonzero Total are skipped, so amounts set
        ' earlier are never overwritten.
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed and upper-cased before the comparison, while ClaseCon
                ' below is compared exactly as stored.
                If (CONCEPTO.TipoConcepto.Trim.ToUpper() = "P") And CONCEPTO.Total = 0 Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    ' This also runs for uncaptured zero-total earnings, so their Exento and
                    ' Gravado end up at zero.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of the hire date's month and day strictly before the
    ''' current system date, not before any date passed in. A 29 February hire date becomes the 28th
    ''' in a non-leap year. Used by p_20A_VACACIONES_prop_ as the start of the vacation count.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim bisiesto As Integer
        Dim str As String
        Dim dtintermedia, dtFechas As Date
        Dim dias As Integer


        ' The leap-year check uses the current year, because that is the year the anniversary is
        ' built in.
        If (mes = 2 And dia = 29) AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year) Then
            bisiesto = 1
        Else
            bisiesto = 0
        End If

        If bisiesto <> 0 Then
            ' The text is day/month/year, and Convert.ToDateTime reads it using the current
            ' culture's date format.
            str = dia - 1 & "/" & mes & "/" & DateTime.Now.Year.ToString
        Else
            str = dia & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If

        dtintermedia = Convert.ToDateTime(str)

        ' A positive result means this year's anniversary has passed. An anniversary that falls on
        ' today gives 0, so last year's date is returned.
        dias = DateDiff(DateInterval.Day, dtintermedia, Date.Now)

        If dias > 0 Then
            Return dtintermedia
        Else
            ' For the previous year's anniversary the leap-year check moves to that year as well.
            If (mes = 2 And dia = 29) AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                bisiesto = 1
            Else
                bisiesto = 0
            End If

            If bisiesto <> 0 Then
                str = dia - 1 & "/" & mes & "/" & DateTime.Now.Year - 1
            Else
                str = dia & "/" & mes & "/" & DateTime.Now.Year - 1
            End If

            dtFechas = Convert.ToDateTime(str)

            Return dtFechas
        End If

    End Function


    ''' <summary>
    ''' Runs the full settlement in a fixed order over one shared concept collection. Day counts
    ''' come first, then earnings, which add taxable parts to PGR1 and exempt parts to EXEN. The
    ''' fill-in pass follows, then the first PERC total, the exempt and taxable totals, balances and
    ''' deductions. Tax comes next from the finished PGR1, then the rest of the deductions, and
    ''' finally PERC and DEDU are recomputed for the net amount. Moving a step can change results,
    ''' because later steps read earlier ones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me

                '--------------
                'PARTE A
                '--------------

                ' Enteras

                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVIG is set here, before c_DAUS_DIAS_AUSENTISMO_ subtracts absence fractions
                ' from it.
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----------------
                ' PERCEPCIONES
                '----------------
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Overtime, the Sunday premium and the other earnings after it add into PGR1 and
                ' EXEN with +=, so those two totals build up across the following calls.
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Proportional vacation measures from the last anniversary of the hire date to the
                ' termination date on the worker object.
                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The annual accumulations are passed so that exemption already used this year is
                ' subtracted; the taxable excess goes to PGR2.
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' FINIQUITOS
                '20-Abr-2015: Ajuste al proceso de Indemnizaciones de Finiquitos
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Concepts 32, 32A and 33 only receive Totals here; their exemption is split
                ' afterwards.
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow all three calculators, since it divides one ceiling among their
                ' finished Totals.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'FIN FINIQUITOS

                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 42 must be computed before the two payout steps, because both add its
                ' total.
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Runs after the worker-side payout, because it combines 44's Exento into EX44.
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Last specific earning. The fill-in pass that follows only touches earnings still
                ' at zero, so it has to come after all of them.
                .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '26/ENE/2016
                fnAplicaPercepciones(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES,
                                    mSALDOS,
                                    mHORAsEXTRAS,
                                    "F")

                '---------
                'PERC - PERCEPCIONES
                '---------
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------
                'PARTE B: A partir de Percepciones
                '--------------

                '---------
                'P. GR (1)
                '---------
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------
                'EXEN - Exentos   Nomina.
                '--------
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------
                'P GR1 - Percepcion gravable en Nomina
                '--------
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DEUDAS
                fnAplicaSaldoSyDeducciones(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS,
                                           mANUALES,
                                           mSALDOS,
                                           mHORAsEXTRAS,
                                           LiqPrestamos,
                                           "F")


                ' The tax reads PGR1 after every earning and the aggregate steps above have
                ' contributed to it.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Both adjustments add onto concept 51, so they must follow d_51_ISPT_.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '---------------------------------------------------------------------------------
                '22-Sep-2010: Se vuelve a agregar el descuento al final de la quincena
                ' este concepto es con saldo negativo
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '---------------------------------------------------------------------------------
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Uses the PERC total from the first c_PERC_PERCEPCIONES_ call; with no earnings
                ' these three deductions are not computed.
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                '05-Ene-2015: Ajuste para cuando existan mas Deducciones en Fin de Año
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' PERC is recalculated after this step, and DEDU is computed only once every
                ' deduction is in place.
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '10-Ene-2013: Se mueve la funcion al final para que aplique antes
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With  'ME
        Catch ex As Exception
            ' Any failure that escapes the individual steps stops the rest of the sequence at that
            ' point.
            System.Windows.Forms.MessageBox.Show("CLS_WELDETEC_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
