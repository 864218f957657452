' Computes the finiquito settlement for one worker by filling in a shared concept collection keyed
' by string codes such as "10", "EX10", "PGR1" and "EXEN". ProcesarCalculoFiniquito runs the steps
' in a fixed order: day counters, then perceptions, the exempt split for indemnities, totals, tax,
' deductions, provisions and the final totals. Each routine writes Total, Exento and Gravado on
' its own concept. It also adds its taxable remainder to PGR1 (PGR2 for the bonus) and its exempt
' part to an EX code and to EXEN. Later steps read those sums, so reordering calls changes
' results. Every routine catches its own exceptions, shows the message, and leaves its concepts
' partly written.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.LIQUIDACIONES
Imports LORVAVEX.ESPIRIT.ENUMERADORES

Public Class CLS_BRIDANIA_fin
    Inherits CLS_BRIDANIA

    Dim OPERACION As String

#Region "FINIQUITO"

    ''' <summary>
    ''' Prices four overtime concepts and splits each into exempt and taxable parts. Concept 10 is
    ''' hours at double the hourly rate, 11 is hours at triple, and 17 and 18 are units at twice the
    ''' daily wage. Concepts 10, 17 and 18 share one exempt ceiling, and each uses only what the
    ''' earlier ones left, via EX10 and EX17. Example: SueldoDiario 400 and Cap1 4 on concept 10
    ''' give 400/8*2*4 = 400. Like every function here, the result is returned only through the
    ''' collection and the declared Object return is never set.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                          ByVal mCONCEPTOSHrs As CLS_TiempoExtra_Collection) As Object
        Try
            With mCONCEPTOS

                Dim pSueldoMinimo As Double
                Dim pLimiteExento As Double
                Dim pCantidadHrs As Integer
                Dim k As Integer

                Dim WC As CLS_CONCEPTO
                Dim WT As CLS_TRABAJADOR = mTRABAJADOR

                Dim WPeriodo As Espirit.CLS_PERIODO = mPERIODO

                ' Only 10, 11 and EX10 are zeroed at the start; EX17 and EX18 are written only
                ' inside their own branches and keep prior values when those concepts are not
                ' captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' pCantidadHrs doubles the exempt ceiling once concept 10 reaches nine hours: Cap1
                ' = 8 gives 1, Cap1 = 9 or more gives 2, so with a minimum wage of 250 the ceiling
                ' is 1250 or 2500.
                pCantidadHrs = IIf(.Item("10").Cap1 < 9, 1, 2)


                'CONCEPTO: 10 HORAS_EXTRAS AL 100%
                If .Item("10").Capturado Then 'Al 100

                    ' The minimum wage comes from the base class for this worker and period; it is
                    ' both the wage-level test below and the unit of the exempt ceiling.
                    pSueldoMinimo = GetSalarioMinimo_(WT, WPeriodo)
                    ' The ceiling is five minimum wages per block of hours; it is recomputed
                    ' identically for 17 and 18, so all three concepts compare against the same
                    ' figure.
                    pLimiteExento = pSueldoMinimo * 5 * pCantidadHrs

                    ' REGLAMENTO 
                    ' Art 28 Inc b
                    ' Si el trabajador gana mas del doble del salario minimo, 9 horas extraordinarios no es exento.
                    ' 
                    If .Item("10").Cap1 <> 0 Then
                        ' Cap1 is a count of hours priced at SueldoDiario/8 per hour times two;
                        ' when Cap1 is zero, Cap2 is taken as a ready amount instead.
                        .Item("10").Total = ((WT.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' and nothing is added to PGR1 for this concept.
                    If WT.SueldoDiario <= pSueldoMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage only half of the amount can be exempt, and only
                        ' while that half fits under the ceiling; the other half goes to PGR1.
                        If (.Item("10").Total / 2) <= pLimiteExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += ((.Item("10").Total / 2))
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Example: Total 3000 with ceiling 1250 gives a half of 1500, which
                            ' exceeds 1250, so EX10 = 1250 and PGR1 grows by 1750.
                            .Item("EX10").Total = pLimiteExento
                            .Item("PGR1").Total += .Item("10").Total - pLimiteExento
                            .Item("10").Exento = pLimiteExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                'CONCEPTO: 11 HORAS_EXTRAS AL 150%
                If .Item("11").Capturado Then 'Al 150
                    ' Concept 11 is hours at SueldoDiario/8 times three and is never exempt, so
                    ' its whole amount goes to PGR1.
                    .Item("11").Total = ((WT.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'CONCEPTO: 17 HORAS EXTRAS DOMINICALES 100%
                If .Item("17").Capturado Then ' Al100 2 dias
                    ' The same ceiling is rebuilt here; pCantidadHrs still comes from concept 10's
                    ' hours, not from concept 17.
                    pSueldoMinimo = GetSalarioMinimo_(WT, WPeriodo)
                    pLimiteExento = pSueldoMinimo * 5 * pCantidadHrs

                    If .Item("17").Cap1 <> 0 Then
                        ' Unlike concept 10, Cap1 here multiplies twice the full daily wage, not
                        ' an hourly rate.
                        .Item("17").Total = (WT.SueldoDiario * 2) * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If WT.SueldoDiario <= pSueldoMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt half of 17 must fit beside what concept 10 already used.
                        ' Example: ceiling 1250, EX10 800, Total 1200 gives 600 + 800 = 1400,
                        ' which exceeds 1250, so EX17 = 450 and PGR1 grows by 750.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= pLimiteExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += ((.Item("17").Total / 2))
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remaining room is the ceiling minus EX10; Exento gets the same
                            ' value so that EX17 and the concept's split agree.
                            .Item("EX17").Total = pLimiteExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = pLimiteExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                'CONCEPTO: 18 HORAS EXTRAS DOMINICALES 150%
                If .Item("18").Capturado Then 'Al 200 2 dias
                    pSueldoMinimo = GetSalarioMinimo_(WT, WPeriodo)
                    pLimiteExento = pSueldoMinimo * 5 * pCantidadHrs

                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = (WT.SueldoDiario * 2) * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If WT.SueldoDiario <= pSueldoMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 competes with both earlier exempt amounts, EX10 and EX17, for
                        ' the one ceiling.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= pLimiteExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += ((.Item("18").Total / 2))
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Whatever 10 and 17 left under the ceiling becomes EX18, and the rest
                            ' of 18 goes to PGR1.
                            .Item("EX18").Total = pLimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = pLimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' TOTAL EXENTO HORAS EXTRAS 10-17-18
                .Item("EXEN").Total += .Item("EX10").Total
                ' EXEN is added to, not assigned, because other routines also accumulate their
                ' exempt amounts into it during the same calculation.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the overtime concepts keep whatever was
            ' written before the failure and the sequence continues.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium from one of three inputs, checked in priority order. Cap3 is a
    ''' ready amount, Cap2 is a count of days priced with the premium factor, and Cap1 is a count of
    ''' days that first passes exclusion lists by worker type, department, position and rest day. In
    ''' every branch the exempt ceiling is one minimum wage per counted day, and any excess goes to
    ''' PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Espirit.CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WPeriodo As Espirit.CLS_PERIODO = mPERIODO
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS

            Dim pLimiteExento As Double
            Dim vDias As Double = WC.Item("DVIG").Total - WC.Item("DAUS").Total

            'REGLAMENTO
            '       Art 28  Inc. e
            '       Se consideran trabajados los dias de descanso y festivos siempre y cuando se haya trabajado la semana anterior completa.
            '       los domingos se trabajan solo cuando tienen turnos rotativos. 

            If WC.Item("19").Cap1 <> 0 Or WC.Item("19").Cap2 <> 0 Or WC.Item("19").Cap3 <> 0 Or WC.Item("19").Capturado = True Then

                ' Cap3 wins over the day counts, but its exempt ceiling still uses Cap2 as the
                ' number of days. With Cap2 at zero, the ceiling is zero and the whole Cap3 amount
                ' goes to PGR1.
                If WC.Item("19").Cap3 <> 0 Then
                    WC.Item("19").Total = WC.Item("19").Cap3
                    pLimiteExento = GetSalarioMinimo_(WT, WPeriodo)
                    ' Example: Cap3 600, Cap2 2 and minimum wage 250 give a ceiling of 500, so
                    ' EX19 = 500 and PGR1 grows by 100.
                    If WC.Item("19").Total > pLimiteExento * WC.Item("19").Cap2 Then
                        WC.Item("EX19").Total = pLimiteExento * WC.Item("19").Cap2
                        WC.Item("PGR1").Total += (WC.Item("19").Total - (pLimiteExento * WC.Item("19").Cap2))
                        WC.Item("19").Exento = pLimiteExento * WC.Item("19").Cap2
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    Else
                        WC.Item("EX19").Total = WC.Item("19").Total
                        WC.Item("19").Exento = WC.Item("19").Total
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    End If

                ElseIf WC.Item("19").Cap2 <> 0 Then
                    'CALCULA PRIMA DOMINICAL DE INTENDENCIA
                    WC.Item("19").Total = WC.Item("19").Cap2 * WT.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Example for the Cap2 branch: 3 days, SueldoDiario 400 and PrimaDominical
                    ' 0.25 give 300. This is under the ceiling of 3*250 = 750, so it is fully
                    ' exempt.
                    pLimiteExento = GetSalarioMinimo_(WT, WPeriodo)
                    If WC.Item("19").Total > pLimiteExento * WC.Item("19").Cap2 Then
                        WC.Item("EX19").Total = pLimiteExento * WC.Item("19").Cap2
                        WC.Item("PGR1").Total += (WC.Item("19").Total - (pLimiteExento * WC.Item("19").Cap2))
                        WC.Item("19").Exento = pLimiteExento * WC.Item("19").Cap2
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    Else
                        WC.Item("EX19").Total = WC.Item("19").Total
                        WC.Item("19").Exento = WC.Item("19").Total
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    End If

                ElseIf WC.Item("19").Cap1 <> 0 Then
                    ' InStr returns a position, so any non-zero match counts as true. The match is
                    ' by substring inside the parameter text, not by whole list entries. Exiting
                    ' here also skips the EXEN addition at the end.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, WT.TipoTrabajador.Trim) Then
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, WT.ClaveDepartamento.Trim) Then
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, WT.ClavePuesto.Trim) Then
                        Exit Function
                    End If
                    ' A worker whose first or second rest day is Sunday gets no general Sunday
                    ' premium; concept 19 keeps the values it had before this call.
                    If WT.Descanso1.Trim = "DOMINGO" Or WT.Descanso2.Trim = "DOMINGO" Then
                        Exit Function
                    End If
                    'CALCULA PRIMA DOMINICAL GENERAL
                    WC.Item("19").Total = WC.Item("19").Cap1 * WT.SueldoDiario * gPARAMS02.PrimaDominical
                    ' The ceiling for the general branch is the minimum wage times the Cap1 day
                    ' count, mirroring the Cap2 branch.
                    pLimiteExento = GetSalarioMinimo_(WT, WPeriodo)

                    ' Example: Cap1 4, SueldoDiario 1200 and factor 0.25 give 1200; the ceiling is
                    ' 4*250 = 1000, so EX19 = 1000 and PGR1 grows by 200.
                    If WC.Item("19").Total > pLimiteExento * WC.Item("19").Cap1 Then
                        WC.Item("EX19").Total = pLimiteExento * WC.Item("19").Cap1
                        WC.Item("PGR1").Total += (WC.Item("19").Total - (pLimiteExento * WC.Item("19").Cap1))
                        WC.Item("19").Exento = pLimiteExento * WC.Item("19").Cap1
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    Else
                        WC.Item("EX19").Total = WC.Item("19").Total
                        WC.Item("19").Exento = WC.Item("19").Total
                        WC.Item("19").Gravado = WC.Item("19").Total - WC.Item("19").Exento
                    End If
                End If

            End If

            ' This runs even when none of the three inputs was set, so EX19's current value is
            ' added to EXEN either way.
            WC.Item("EXEN").Total += WC.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay. A captured concept 20A uses Cap1 days times the daily
    ''' wage, or the Cap2 amount. Otherwise the F09 settlement key looks up days by years of
    ''' service, and every other key accrues days since the last anniversary. Cap1 ends up holding
    ''' the vacation days, which are copied into DVAC and seeded into concept 21 for
    ''' p_21_PRIMA_VACACIONAL_FIN_, so this must run before that routine.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                               ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos,
                                               ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Dim WT As CLS_TRABAJADORc = mTRABAJADOR
        Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
        Try
            ' Captured input bypasses the settlement-key logic entirely and is fully taxable.
            If WC.Item("20A").Capturado Then
                If WC.Item("20A").Cap1 <> 0 Then
                    WC.Item("20A").Total = (WC.Item("20A").Cap1) * WT.SueldoDiario
                Else
                    WC.Item("20A").Total = WC.Item("20A").Cap2
                End If
                WC.Item("PGR1").Total += WC.Item("20A").Total
                WC.Item("20A").Exento = 0
                WC.Item("20A").Gravado = WC.Item("20A").Total - WC.Item("20A").Exento
            Else
                ' The key is trimmed before comparing here, so a space-padded "F09" still selects
                ' the lookup branch.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim vDias As Double
                    Dim vFactorDiarios As Double
                    Dim vFechaPagoVacaciones As Date
                    Dim vVacionesPagadas As Double = 0
                    Dim vCantidadDias As Integer
                    Dim vProporcion As Double
                    Dim vPrimaVacacional As Double

                    'Obtener Ultimo aniversario
                    vFechaPagoVacaciones = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If the termination comes before the anniversary returned for the hire date,
                    ' the start moves back one year so the accrual period never starts after the
                    ' termination.
                    If mFINIQUITO.FechaBaja < vFechaPagoVacaciones Then
                        vFechaPagoVacaciones = DateAdd(DateInterval.Year, -1, vFechaPagoVacaciones)
                    End If

                    'Obtener cantidad de dias a pagar vacaciones
                    vCantidadDias = DateDiff(DateInterval.Day, vFechaPagoVacaciones, mFINIQUITO.FechaBaja) + 1

                    'Tomar el factor diarios de la prestacion de vacaciones.
                    vFactorDiarios = (WT.PrestacionVacaciones / 365)

                    'FACTORX DIARIOS X CANTIDAD DE DIAS PARA SACAR EL RESULTADO.
                    vDias = vVacionesPagadas
                    ' The accrual is days in the period times the annual vacation entitlement over
                    ' 365. Example: entitlement 12 and 100 days give 12/365*100 = 3.29 days.
                    vDias += (vFactorDiarios * vCantidadDias)

                    ' Days times the daily wage give the amount, for example 3.29*400 = 1315.07.
                    vProporcion = vDias * WT.SueldoDiario
                    vPrimaVacacional = (vProporcion + WC.Item("20A").Total) * (WT.PrestacionPrimaVacacional / 100)

                    ' Cap1 receives the fractional day count so DVAC and concept 21 can read it
                    ' below.
                    WC.Item("20A").Cap1 = vDias
                    WC.Item("20A").Total = vProporcion
                    ' The proportional amount is fully taxable and goes to PGR1; Exento is zero.
                    WC.Item("PGR1").Total += vProporcion
                    WC.Item("20A").Exento = 0
                    WC.Item("20A").Gravado = WC.Item("20A").Total - WC.Item("20A").Exento

                    ' Concept 21 is cleared so the seeding block below marks it captured with
                    ' these days. This sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path,
                    ' unless concept 21 has a non-zero Cap3.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim vAniversario As Integer
                    Dim vFechaPagoVacaciones As DataTable
                    Dim vDiasDif As DataRow
                    Dim vDias As Double

                    'Obtener Ultimo aniversario
                    vAniversario = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division truncates the years, so 1001 days gives 2 years and 801
                    ' days gives 2. The Decimal.Truncate below therefore always receives a whole
                    ' number.
                    vAniversario = vAniversario \ 365
                    vAniversario = System.Convert.ToInt32(Decimal.Truncate(vAniversario))
                    ' Fewer than 365 days of service give zero years, which becomes 1, so the
                    ' lookup always asks for at least the first-year row. Example: 200 days gives
                    ' 0, then 1.
                    vAniversario = IIf(vAniversario <= 0, 1, vAniversario)

                    vDias = 0

                    ' Only the first row of the returned table is read, and a null VACACIONES_DIF
                    ' counts as zero days. A returned table with no rows makes Rows(0) throw, and
                    ' the Catch reports it.
                    vFechaPagoVacaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                                         "SAE", "SA", vAniversario)

                    If Not vFechaPagoVacaciones Is Nothing Then
                        vDiasDif = vFechaPagoVacaciones.Rows(0)
                        vDias = IIf(Not IsDBNull(vDiasDif("VACACIONES_DIF")), _
                                    vDiasDif("VACACIONES_DIF"), 0)
                    End If

                    ' The F09 amount is set as taxable on the concept, but unlike the other two
                    ' branches it is not added to PGR1 here.
                    WC.Item("20A").Cap1 = vDias
                    WC.Item("20A").Total = vDias * WT.SueldoDiario

                    WC.Item("20A").Exento = 0
                    WC.Item("20A").Gravado = WC.Item("20A").Total - WC.Item("20A").Exento

                End If


            End If

            ' DVAC takes the day count from Cap1 in every branch. When the captured Cap2 amount is
            ' used, Cap1 may be zero and DVAC becomes zero.
            mCONCEPTOS.Item("DVAC").Total = WC.Item("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3, is not captured and has no Cap1, so
            ' an explicit entry on concept 21 is left alone.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = WC.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches the vacation premium to the captured or the proportional routine of the base
    ''' class. After p_20A_VacacionesProporcion has seeded concept 21, the captured path is the
    ''' usual one.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Espirit.CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, ByVal mCONCEPTOSANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WPeriodo As Espirit.CLS_PERIODO = mPERIODO
            Dim CA As CLS_Collection_Conceptos = mCONCEPTOSANUALES

            ' A non-zero Cap3 also selects the captured path. Cap2 is overwritten with the
            ' worker's f_pvaca before the call, so any value typed in Cap2 is replaced.
            If WC.Item("21").Capturado = True Or WC.Item("21").Cap3 <> 0 Then
                WC.Item("21").Cap2 = WT.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(WT, WPeriodo, WC, CA)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(WT, WPeriodo _
                                                  , WC _
                                                  , CA)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus and its exempt share. Captured input is a ready
    ''' amount in Cap1 or Cap2. Otherwise F09 looks up days by years of service, and every other key
    ''' accrues days from 1 January of the termination year, or from the hire date, less certain
    ''' absences. The exempt ceiling is 30 minimum wages minus what EX30 already used this year. The
    ''' excess goes to PGR2, not PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADOR = mTRABAJADOR
            Dim WPeriodo As Espirit.CLS_PERIODO = mPERIODO
            Dim pLimiteExento As Double

            ' Here Cap1 is an amount, not a day count as in the vacation routine.
            If WC.Item("30").Capturado = True Then
                If WC.Item("30").Cap1 <> 0 Then
                    WC.Item("30").Total = WC.Item("30").Cap1
                ElseIf WC.Item("30").Cap2 <> 0 Then
                    WC.Item("30").Total = WC.Item("30").Cap2
                Else
                    WC.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim vFechaInicialCalculo As Date
                    Dim vtAusentismos As DataTable
                    Dim vRowAusentismos() As DataRow
                    Dim vSelectNo As String
                    Dim vDiasVig As Integer
                    Dim vDiasAusentismos As Integer = 0

                    Dim vDias As Integer
                    Dim vFactorDiarios As Double
                    Dim vTotal As Double

                    ' The year comes from the termination date, not from the machine clock. The string
                    ' parses to 1 January in both day-first and month-first cultures because day
                    ' and month are both 01.
                    vFechaInicialCalculo = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                    ' A hire date inside the termination year moves the accrual start to the hire
                    ' date.
                    If mFINIQUITO.FechaIngreso >= vFechaInicialCalculo Then
                        vFechaInicialCalculo = mFINIQUITO.FechaIngreso
                    End If

                    ' Each matching absence row counts as one day. The filter uses the
                    ' #MM/dd/yyyy# date literals that DataTable.Select expects, whatever the
                    ' machine culture. Only the types F, P, X and S reduce the bonus days.
                    vtAusentismos = WT.GetAusentismos
                    If Not vtAusentismos Is Nothing Then
                        vSelectNo = "(fecha_ausentismo>=#" & Format(vFechaInicialCalculo, "MM/dd/yyyy") & "#) AND" & _
                                    " (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND" & _
                                    " (tipo_ausentismo IN ('F','P','X','S'))"
                        vRowAusentismos = vtAusentismos.Select(vSelectNo)
                        vDiasAusentismos = vRowAusentismos.Length
                    End If

                    ' Example: a start 89 days before the termination with 4 absences gives 89 - 4
                    ' = 85, and the inclusive adjustment below makes 86.
                    vDiasVig = DateDiff(DateInterval.Day, vFechaInicialCalculo, mFINIQUITO.FechaBaja)
                    vDiasVig -= vDiasAusentismos

                    ' A termination before the start date gives zero days instead of a negative
                    ' count.
                    If mFINIQUITO.FechaBaja >= vFechaInicialCalculo Then
                        vDiasVig = vDiasVig + 1
                    Else
                        vDiasVig = 0
                    End If

                    ' The daily factor is the annual bonus entitlement over 365. Example: 15 days
                    ' gives 0.0411 per day.
                    vFactorDiarios = (WT.PrestacionAguinaldo / 365)

                    'FACTORX DIARIOS X CANTIDAD DE DIAS PARA SACAR EL RESULTADO.
                    vDias = vDiasVig

                    ' Example: 0.0411*86 = 3.53 days, times SueldoDiario 400 = 1413.70.
                    vTotal = (vFactorDiarios * vDias) * WT.SueldoDiario

                    ' Cap1 stores the fractional bonus days for display, not the calendar days.
                    WC.Item("30").Cap1 = (vFactorDiarios * vDias)
                    WC.Item("30").Total = vTotal

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim vAniversario As Integer
                    Dim vFechaPagoAguinaldo As DataTable
                    Dim vDiasDif As DataRow
                    ' vDias is Integer here, so a fractional AGUINALDO_DIF is rounded when
                    ' assigned. The vacation routine keeps a Double instead.
                    Dim vDias As Integer

                    vAniversario = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' The same Integer division truncates the years here too: 1001 days gives 2
                    ' before Truncate runs. Vacations and bonus therefore look up the same years
                    ' row for the same dates.
                    vAniversario = vAniversario \ 365
                    vAniversario = System.Convert.ToInt32(Decimal.Truncate(vAniversario))
                    vAniversario = IIf(vAniversario <= 0, 1, vAniversario)

                    vDias = 0

                    vFechaPagoAguinaldo = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, _
                                                                        "SAE", "SA", vAniversario)

                    If Not vFechaPagoAguinaldo Is Nothing Then
                        vDiasDif = vFechaPagoAguinaldo.Rows(0)
                        ' A null AGUINALDO_DIF counts as zero days, which leaves the bonus at zero
                        ' for the F09 key.
                        vDias = IIf(Not IsDBNull(vDiasDif("AGUINALDO_DIF")), _
                                    vDiasDif("AGUINALDO_DIF"), 0)
                    End If

                    WC.Item("30").Cap1 = vDias
                    WC.Item("30").Total = vDias * WT.SueldoDiario

                End If

            End If

            ' The ceiling applies to every branch, including captured amounts. Example: minimum
            ' wage 250 gives 7500.
            pLimiteExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The exempt amount already used this year in EX30 reduces the ceiling. Example: 7500
            ' - 2000 = 5500.
            pLimiteExento -= mANUALES.Item("EX30").AcumuladoAnual
            ' A negative remainder becomes zero, so once the year's ceiling is spent the whole
            ' bonus is taxable.
            pLimiteExento = IIf(pLimiteExento < 0, 0, pLimiteExento)

            ' Example: a bonus of 6000 against 5500 gives EX30 = 5500 and adds 500 to PGR2.
            If WC.Item("30").Total > pLimiteExento Then
                WC.Item("EX30").Total = pLimiteExento
                WC.Item("PGR2").Total += (WC.Item("30").Total - WC.Item("EX30").Total)
                WC.Item("30").Exento = pLimiteExento
                WC.Item("30").Gravado = WC.Item("30").Total - WC.Item("30").Exento
            Else
                WC.Item("EX30").Total = WC.Item("30").Total
                WC.Item("PGR2").Total += (WC.Item("30").Total - WC.Item("EX30").Total)
                WC.Item("30").Exento = WC.Item("30").Total
                WC.Item("30").Gravado = WC.Item("30").Total - WC.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the indemnity in concept 32. Captured input under any key other than F05 is Cap1
    ''' days times the daily wage, or the Cap2 or Cap3 amount. Otherwise the settlement fields are
    ''' tried in order: AntiguedadMonto, IndemnizacionMeses as 30-day months, IndeminizacionDias,
    ''' then AntiguedadDias. The F05 key uses the captured Cap3 as the daily rate in place of
    ''' SueldoDiario. When every field is zero, Total keeps its prior value. Exempt and taxable
    ''' parts are set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos,
                                                ByVal mFINIQUITO As CLS_FINIQUITO
                                                ) As Object

        Try
            Dim WC As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' The key is compared without Trim here, unlike the vacation and bonus routines. A
            ' captured concept under F05 falls to the F05 branch below rather than using its
            ' captured amounts.
            If WC.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If WC.Cap1 <> 0 Then
                    WC.Total = WC.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf WC.Cap2 <> 0 Then
                    WC.Total = WC.Cap2
                ElseIf WC.Cap3 <> 0 Then
                    WC.Total = WC.Cap3
                Else
                    WC.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' With a ready amount, Cap1 back-calculates the equivalent days by
                        ' dividing by the daily wage.
                        WC.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        WC.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months convert at 30 days each. Example: 3 months at SueldoDiario 400
                        ' give 90 days and 36000.
                        WC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        WC.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        WC.Cap1 = mFINIQUITO.IndeminizacionDias
                        WC.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        WC.Cap1 = mFINIQUITO.AntiguedadDias
                        WC.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Under F05 the same priority order applies, but every amount is priced at
                    ' Cap3 instead of the worker's daily wage.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        WC.Cap1 = mFINIQUITO.AntiguedadMonto / WC.Cap3
                        WC.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        WC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        WC.Total = mFINIQUITO.IndemnizacionMeses * 30 * WC.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        WC.Cap1 = mFINIQUITO.IndeminizacionDias
                        WC.Total = mFINIQUITO.IndeminizacionDias * WC.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        WC.Cap1 = mFINIQUITO.AntiguedadDias
                        WC.Total = mFINIQUITO.AntiguedadDias * WC.Cap3
                    End If
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity in concept 32A. Captured input is a ready amount in
    ''' Cap1 or Cap2. Otherwise it is calculated when the key is F03, or when the worker's
    ''' Antiguedad is 15 or more. When both hold, the second block overwrites the first with the
    ''' same result. The exempt split comes later in c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim pSalarioMin As Double

            Dim aniosEnteros As Double

            pSalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            ' Captured Cap1 here is an amount, not a day count.
            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If

            Else
                ' The key is compared untrimmed, as in the indemnity routine.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    aniosEnteros = mFINIQUITO.AntiguedadDias
                    aniosEnteros = aniosEnteros / 365
                    ' Years round up only when the fraction reaches 0.49; otherwise the fractional
                    ' value is kept, not truncated. Example: 2010/365 = 5.507 becomes 6, and
                    ' 2000/365 = 5.479 stays 5.479.
                    If aniosEnteros - Decimal.Truncate(aniosEnteros) >= 0.49 Then
                        aniosEnteros = Decimal.Truncate(aniosEnteros) + 1
                    Else
                        aniosEnteros = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 multiplies the rounded settlement years by the worker's Antiguedad
                    ' times 365, and Total prices that figure at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = aniosEnteros * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                'INDEMNIZACION 20 DIAS SI ANTIGUEDAD MAYOR A 15 AÑOS
                If mTRABAJADOR.Antiguedad >= 15 Then
                    aniosEnteros = mFINIQUITO.AntiguedadDias
                    aniosEnteros = aniosEnteros / 365
                    If aniosEnteros - Decimal.Truncate(aniosEnteros) >= 0.49 Then
                        aniosEnteros = Decimal.Truncate(aniosEnteros) + 1
                    Else
                        aniosEnteros = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = aniosEnteros * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement gratuity only from captured input, Cap1 first and then Cap2. When not
    ''' captured, concept 32B keeps whatever Total it already had. No exempt split or PGR1 addition
    ''' happens here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium in concept 33, with the daily rate capped at twice
    ''' SalarioMinimoZona. Captured Cap1 is a number of days at the capped rate, and Cap2 is a ready
    ''' amount. Otherwise it is calculated for the F03 key or when the worker's Antiguedad is 15 or
    ''' more. It uses PrimaAntiguedad days per year and the settlement's Antiguedad years, rounded
    ''' up from a 0.49 fraction.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos,
                                           ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim aniosEnteros As Double

            ' Esta función determina si el trabajador tiene que percibir la prima de antiguedad.
            Dim cantidadSalirios As Double

            ' The zone minimum wage comes from global parameters, not from the per-worker lookup
            ' used elsewhere in this class.
            cantidadSalirios = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado = True Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: minimum 250 gives a cap of 500, so SueldoDiario 700 is priced at
                    ' 500 and Cap1 of 12 days gives 6000.
                    If mTRABAJADOR.SueldoDiario > cantidadSalirios * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (cantidadSalirios * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If

            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    aniosEnteros = mFINIQUITO.Antiguedad

                    ' Unlike the 20-day routine, a fraction below 0.49 is truncated. Example: 7.6
                    ' years become 8, and 7.3 become 7.
                    If aniosEnteros - Decimal.Truncate(aniosEnteros) >= 0.49 Then
                        aniosEnteros = Decimal.Truncate(aniosEnteros) + 1
                    Else
                        aniosEnteros = Decimal.Truncate(aniosEnteros)
                    End If

                    If mTRABAJADOR.SueldoDiario > cantidadSalirios * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: PrimaAntiguedad 12, 8 years and the capped rate 500 give
                        ' 500*12*8 = 48000, and Cap1 records the 12 days.
                        mCONCEPTOS.Item("33").Total = cantidadSalirios * 2 * mFINIQUITO.PrimaAntiguedad * aniosEnteros
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * aniosEnteros
                    End If

                End If

                ' The 15-year test reads the worker's Antiguedad, while the years used in the
                ' amount come from the settlement's Antiguedad.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    aniosEnteros = mFINIQUITO.Antiguedad

                    If aniosEnteros - Decimal.Truncate(aniosEnteros) >= 0.49 Then
                        aniosEnteros = Decimal.Truncate(aniosEnteros) + 1
                    Else
                        aniosEnteros = Decimal.Truncate(aniosEnteros)
                    End If

                    If mTRABAJADOR.SueldoDiario > cantidadSalirios * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = cantidadSalirios * 2 * mFINIQUITO.PrimaAntiguedad * aniosEnteros
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * aniosEnteros
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the punctuality award in concept 40B from the captured Cap1 amount and treats it as
    ''' fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                    ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                    ByVal mSALDOS As CLS_Saldos_Collection, _
                                    ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            ' Without capture, Total keeps its prior value, which p_41C_PREMIO_ASISTENCIA_CC_FIN_
            ' may have set.
            If WC.Item("40B").Capturado = True Then
                WC.Item("40B").Total = WC.Item("40B").Cap1
            End If
            ' The addition to PGR1 runs whether or not the concept was captured, so any existing
            ' 40B total becomes taxable base.
            WC.Item("PGR1").Total += WC.Item("40B").Total
            WC.Item("40B").Exento = 0
            WC.Item("40B").Gravado = WC.Item("40B").Total - WC.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the attendance award in concept 41A from captured input, preferring the Cap2 amount
    ''' over Cap1, and treats it as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                    ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                    ByVal mSALDOS As CLS_Saldos_Collection, _
                                    ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            If WC.Item("41A").Capturado = True Then
                If WC.Item("41A").Cap2 <> 0 Then
                    WC.Item("41A").Total = WC.Item("41A").Cap2
                Else
                    WC.Item("41A").Total = WC.Item("41A").Cap1
                End If
                ' The same amount is copied to 53E whenever the concept is captured.
                WC.Item("53E").Total = WC.Item("41A").Total
            End If

            ' This runs outside the capture test, so an existing 41A total is added to PGR1 even
            ' without capture.
            WC.Item("PGR1").Total += WC.Item("41A").Total
            WC.Item("41A").Exento = 0
            WC.Item("41A").Gravado = WC.Item("41A").Total - WC.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the attendance award in concept 41C as Cap1 days at the daily wage and copies the
    ''' amount into 40B as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                       ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                       ByVal mSALDOS As CLS_Saldos_Collection, _
                                       ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            If WC.Item("41C").Capturado = True Then
                WC.Item("41C").Total = WC.Item("41C").Cap1 * WT.SueldoDiario
                ' 40B receives the same amount here, but only 41C is added to PGR1 in this
                ' routine. Calling the 40B routine afterwards would add the amount to PGR1 a
                ' second time.
                WC.Item("40B").Total = WC.Item("41C").Total
                WC.Item("40B").Exento = 0
                WC.Item("40B").Gravado = WC.Item("40B").Total - WC.Item("40B").Exento
            End If
            
            ' Example: Cap1 2 at SueldoDiario 400 give 800 added to PGR1.
            WC.Item("PGR1").Total += WC.Item("41C").Total
            WC.Item("41C").Exento = 0
            WC.Item("41C").Gravado = WC.Item("41C").Total - WC.Item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund in concept 44 as fully exempt. Captured input takes the
    ''' first non-zero of Cap1, Cap2 and Cap3. Otherwise it is the balance under "54" plus this
    ''' calculation's concept 42 total. EX44 is assigned here and only added to by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this routine must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                        ByVal mSALDOS As CLS_Saldos_Collection) As Object
        Try
            With mCONCEPTOS.Item("44")

                ' A captured concept with all three caps at zero settles at zero.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' Assignment rather than addition resets EX44 to this concept's exempt amount.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' Without a "54" balance, Total and Exento keep their prior values and only
                    ' the 42 total is added onto them.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' Example: balance 5000 and concept 42 at 200 give Total and Exento of 5200.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the employer savings fund in concept 44A the same way as concept 44, but from the
    ''' "54A" balance. Its exempt amount is added onto EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                    ByVal mSALDOS As CLS_Saldos_Collection) As Object
        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' Addition here relies on p_44_LiquidacionFondoAhorroTrabajador having
                    ' assigned EX44 first.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    ' Without a "54A" balance only the 42 total is added, onto whatever 44A
                    ' already held.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers in concept 45 and their exempt part, which is stored on EX49 and
    ''' concept 49. The day count comes from DVIG or DNOM plus SEPD and DPEND. The exempt ceiling is
    ''' one minimum wage per day, compared against the voucher total plus what was accumulated this
    ''' month. The amount is the captured Cap1 value or the daily wage times days times a factor
    ''' chosen by worker type.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                                ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                                ByVal mSALDOS As CLS_Saldos_Collection, _
                                                ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            Dim WC As CLS_Collection_Conceptos
            Dim WA As CLS_Collection_Conceptos

            Dim anios As Integer
            Dim ejercicio As Integer

            Dim vFechaCalculoInicialVacaciones As Date
            Dim vFechaCalculoFinalVacaciones As Date

            With mTRABAJADOR
                Dim WPeriodo As Espirit.CLS_PERIODO = mPERIODO
                Dim pDiasTrabajados As Double
                Dim WT As CLS_TRABAJADORc = mTRABAJADOR
                WC = mCONCEPTOS
                WA = mANUALES

                pDiasTrabajados = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(WT.Clave.Trim, WPeriodo.Ejercicio, WPeriodo.MesAcumula)
                pDiasTrabajados += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(WT.Clave.Trim, WPeriodo.Ejercicio, WPeriodo.MesAcumula)

                Dim pCantidadDias As Integer
                Dim pSueldoMinimo As Double
                Dim pTotalPercepciones As Double
                Dim pFactor As Double

                'Se determinan los dias para calculo
                If WC.Item("DVIG").Total <> 0 And WC.Item("DNOM").Total = 0 Then
                    ' DNOM wins whenever it is non-zero. When both DVIG and DNOM are zero, only
                    ' SEPD and DPEND count. Assigning to the Integer pCantidadDias rounds
                    ' fractional days.
                    pCantidadDias = WC.Item("DVIG").Total
                ElseIf WC.Item("DVIG").Total = 0 And WC.Item("DNOM").Total <> 0 Then
                    pCantidadDias = WC.Item("DNOM").Total
                ElseIf WC.Item("DVIG").Total <> 0 And WC.Item("DNOM").Total <> 0 Then
                    pCantidadDias = WC.Item("DNOM").Total
                End If
                ' SEPD and DPEND are added in every case, so a weekly seventh day and pending days
                ' raise both the voucher days and the ceiling.
                pCantidadDias += WC.Item("SEPD").Total + WC.Item("DPEND").Total

                pSueldoMinimo = gPARAMS02.SalarioMinimoZona
                Dim pLimiteExento As Double
                pLimiteExento = pSueldoMinimo * 30

                ' Multiplying by 30 and dividing by 30 cancels out, leaving minimum wage times
                ' days. Example: 250 and 15 days give 3750.
                pLimiteExento = (pLimiteExento / 30) * pCantidadDias


                Dim pSueldoNeto As Double = 0
                Dim pExento As Double = 0
                Dim pGravado As Double = 0
                Dim pSinFactor As Double = 0

                WC.Item("45").Total = pSinFactor

                ' Se determina el valor de los vales

                If WC.Item("45").Capturado Then
                    pSinFactor = (WC.Item("45").Cap1)
                Else
                    ' Only the first character of the trimmed worker type is tested. An "S"
                    ' selects ValesDespensaSp, and anything else selects ValesDespensaCp.
                    If Mid(WT.TipoTrabajador.Trim, 1, 1) = "S" Then
                        pFactor = gPARAMS02.ValesDespensaSp
                    Else
                        pFactor = gPARAMS02.ValesDespensaCp
                    End If
                    ' Example: SueldoDiario 400, 15 days and factor 0.10 give 600.
                    pSinFactor = (WT.SueldoDiario * pCantidadDias) * pFactor
                End If

                ' Concept 45's Total holds the unrounded, uncapped value; the exempt split below
                ' reads this Total.
                WC.Item("45").Total = pSinFactor

                ' A non-zero Cap2 skips the exempt split entirely, so neither EX49, EXEN nor PGR1
                ' change.
                If pSinFactor <> 0 And WC.Item("45").Cap2 = 0 Then
                    'VALES DE DESPENSA PROPORCIONAL

                    If pLimiteExento > 0 Then
                        If pSinFactor + WA.Item("45").AcumuladoMensual > pLimiteExento Then
                            pSinFactor = pLimiteExento
                        End If
                    End If

                    If pSinFactor - Decimal.Truncate(pSinFactor) > 0.5 Then
                        pSinFactor = Decimal.Truncate(pSinFactor) + 1
                    Else
                        pSinFactor = Decimal.Truncate(pSinFactor)
                    End If

                    ' When the total plus the month's accumulated vouchers fits under the ceiling,
                    ' the whole total is exempt; otherwise the exempt amount is the ceiling.
                    ' Example: 600 with nothing accumulated and ceiling 3750 gives 600 exempt.
                    pExento = IIf((WC.Item("45").Total + WA.Item("45").AcumuladoMensual) <= pLimiteExento _
                              , WC.Item("45").Total, pLimiteExento)

                    ' The exempt amount is recorded on EX49 and added to EXEN, not on a code tied
                    ' to concept 45.
                    WC.Item("EX49").Total = pExento
                    WC.Item("EXEN").Total += WC.Item("EX49").Total

                    ' PGR1 grows by the voucher total minus the exempt amount, which is zero in
                    ' the example above.
                    WC.Item("PGR1").Total += (WC.Item("45").Total - WC.Item("EX49").Total)
                    WC.Item("49").Exento = pExento
                    WC.Item("49").Gravado = WC.Item("49").Total - WC.Item("49").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement in concept 45A from captured input only. Cap2 is a ready
    ''' amount. Cap1 is a monthly figure prorated by days from the current concepts and capped at 30
    ''' minimum wages. The result is fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                       ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                       ByVal mSALDOS As CLS_Saldos_Collection, _
                                       ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WA As CLS_Collection_Conceptos = mANUALES
            Dim WP As Espirit.CLS_PERIODO = mPERIODO

            Dim pVales As Double
            Dim pAnterior As Double
            Dim pActual As Double
            Dim pDiasMes As Double

            Dim pSueldoMinimo As Double
            Dim pLimite As Double

            ' Total is zeroed first, so an uncaptured concept adds nothing to PGR1 below.
            WC.Item("45A").Total = 0

            WT.LoadKardexBasico()

            pDiasMes = Date.DaysInMonth(Year(WP.FechaInicial), Month(WP.FechaInicial))

            ' The day count adds vigente, vacation, seventh and pending days, subtracts absences,
            ' and adds DIASO days, all from this calculation's concepts.
            pAnterior = WC.Item("DVIG").Total + WC.Item("DVAC").Total + WC.Item("SEPD").Total + WC.Item("DPEND").Total
            pAnterior -= WC.Item("DAUS").Total
            pAnterior += WC.Item("DIASO").Total

            pActual = WA.Item("DVIG").AcumuladoMensual + WA.Item("DVAC").AcumuladoMensual + WA.Item("SEPD").AcumuladoMensual + WA.Item("DPEND").AcumuladoMensual
            pActual -= WA.Item("DAUS").AcumuladoMensual
            pActual += WA.Item("DIASO").AcumuladoMensual


            pVales = pAnterior + pActual

            pSueldoMinimo = GetSalarioMinimo_(WT, WP)
            pLimite = pSueldoMinimo * 30
            ' Math.Round with no mode rounds a midpoint to the even whole number.
            pLimite = Math.Round(pLimite, 0)

            If WC.Item("45A").Capturado = True Then
                If WC.Item("45A").Cap2 <> 0 Then
                    WC.Item("45A").Total = WC.Item("45A").Cap2
                Else

                    ' Example: Cap1 900 and 15 days give 900/30*15 = 450.
                    WC.Item("45A").Total = WC.Item("45A").Cap1 / 30 * pAnterior


                    ' Example: a minimum wage of 250 gives a cap of 7500, so 450 stands.
                    If WC.Item("45A").Total > pLimite Then
                        WC.Item("45A").Total = pLimite
                    End If

                End If
            End If

            ' The full complement goes to PGR1 with no exempt part.
            WC.Item("PGR1").Total += WC.Item("45A").Total
            WC.Item("45A").Exento = 0
            WC.Item("45A").Gravado = WC.Item("45A").Total - WC.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the savings box in concept 49Y from captured input, the first non-zero cap, or else
    ''' from the "64" balance. No exempt split or PGR1 addition happens here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                                ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                                ByVal mSALDOS As CLS_Saldos_Collection) As Object
        Try
            Dim WC As CLS_CONCEPTO = mCONCEPTOS.Item("49Y") 'Tipo 49

            Dim WCS As CLS_Collection_Conceptos = mCONCEPTOS

            ' A captured concept with every cap at zero settles at zero.
            If WC.Capturado = True Then
                If WC.Cap1 <> 0 Then
                    WC.Total = WC.Cap1
                ElseIf WC.Cap2 <> 0 Then
                    WC.Total = WC.Cap2
                ElseIf WC.Cap3 <> 0 Then
                    WC.Total = WC.Cap3
                Else
                    WC.Total = 0
                End If
            Else
                ' Without a "64" balance and without capture, Total keeps its prior value.
                If Not mSALDOS.Item("64") Is Nothing Then
                    WC.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box interest in concept 49Z only from captured input, the first non-zero
    ''' cap. Otherwise Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                                   ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                                   ByVal mSALDOS As CLS_Saldos_Collection) As Object
        Try
            Dim WC As CLS_CONCEPTO = mCONCEPTOS.Item("49Z") 'Tipo 49
            Dim WCS As CLS_Collection_Conceptos = mCONCEPTOS
            If WC.Capturado = True Then
                If WC.Cap1 <> 0 Then
                    WC.Total = WC.Cap1
                ElseIf WC.Cap2 <> 0 Then
                    WC.Total = WC.Cap2
                ElseIf WC.Cap3 <> 0 Then
                    WC.Total = WC.Cap3
                Else
                    WC.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax (IMP1), the credit (CRED) and the net result on concept 51 or 51A from the
    ''' PGR1 base plus this month's accumulated base. Each is reduced by its own monthly
    ''' accumulation, so only the part not yet withheld this month is charged. It is Overridable,
    ''' and ProcesarCalculoFiniquito calls it through Me, so a subclass override replaces it in the
    ''' sequence.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                   ByVal mANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WA As CLS_Collection_Conceptos = mANUALES

            Dim pBaseGravable As Double
            Dim pBaseGravable2 As Double
            Dim pISPT As Double
            Dim pSUBS As Double
            Dim pISPTCalculado As Double
            Dim pTABLA1 As CLS_TABLAS_IMPUESTOS
            Dim pTABLA2 As CLS_TABLAS_IMPUESTOS
            Dim pTABLA3 As CLS_TABLAS_IMPUESTOS
            Dim pSinSubsidio As Double
            Dim pNoIsptProyectados As Integer
            Dim vFraccionISPT As Double
            Dim pDias As Double

            pNoIsptProyectados = WP.SecuenciasMes - WP.SecuenciaActual + 1

            ' pDias is used only to prorate a negative net result into 51A.
            pDias = WC.Item("DVIG").Total + WC.Item("DVAC").Total + WC.Item("SEPD").Total + WC.Item("DPEND").Total

            If pNoIsptProyectados <= 0 Then
                pNoIsptProyectados = 1
            End If

            ' A captured PGR1 replaces both the computed total and the monthly accumulation; Cap1
            ' is taken as the whole base and written back into Total.
            If WC.Item("PGR1").Capturado = True Then
                WC.Item("PGR1").Total = WC.Item("PGR1").Cap1
                pBaseGravable = WC.Item("PGR1").Total
            Else
                ' Example: PGR1 total 4000 and a monthly accumulation of 6000 give a base of
                ' 10000.
                pBaseGravable = WC.Item("PGR1").Total + WA.Item("PGR1").AcumuladoMensual
            End If

            'Se obtiene de la tabla el rango donde se encuentra la base gravable
            pTABLA1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pBaseGravable)
            ' Each table lookup returns the bracket row for the base. The 114 result is not read
            ' afterwards; 113 feeds the tax and 115 feeds the credit.
            pTABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pBaseGravable)
            pTABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pBaseGravable)

            'CALCULA EL ISPT POR EL RANGO OBTENIDO EN LA TABLA
            If WC.Item("IMP1").Capturado = True Then
                WC.Item("IMP1").Total = WC.Item("IMP1").Cap1
            Else
                pBaseGravable2 = pTABLA1.LimiteInferior
                pSinSubsidio = pTABLA1.CuotaFija
                vFraccionISPT = pTABLA1.Excedente / 100

                ' Tax is the excess over the bracket's lower limit times Excedente as a percent,
                ' plus CuotaFija. Example: base 10000, lower limit 8000, 20 percent and cuota 500
                ' give 2000*0.20 + 500 = 900.
                pISPTCalculado = ((pBaseGravable - pBaseGravable2) * vFraccionISPT) + pSinSubsidio

                ' Example: 900 less 300 already charged this month gives IMP1 = 600.
                WC.Item("IMP1").Total = (pISPTCalculado - WA.Item("IMP1").AcumuladoMensual)
            End If

            If WC.Item("CRED").Capturado = True Then
                WC.Item("CRED").Total = WC.Item("CRED").Cap1
            Else
                ' The credit is the bracket's fixed amount alone. Example: 100 less 40 already
                ' credited this month gives 60.
                pSUBS = pTABLA3.CuotaFija
                WC.Item("CRED").Total = pSUBS - WA.Item("CRED").AcumuladoMensual
            End If

            ' Example: 600 - 60 = 540, which goes to concept 51 and leaves 51A at zero.
            pISPT = WC.Item("IMP1").Total - WC.Item("CRED").Total

            If pISPT > 0 Then
                WC.Item("51").Total = pISPT
                WC.Item("51A").Total = 0
            Else
                WC.Item("51").Total = 0
                ' A negative result is prorated from a 30-day month to the days of this
                ' calculation and keeps its sign. Example: -60 over 15 days gives -30 in 51A.
                pISPT = (pISPT / 30) * pDias
                WC.Item("51A").Total = pISPT
            End If

            ' Captured values override the computed split. 51A is checked last, so if both are
            ' captured, 51A wins and 51 becomes zero.
            If WC.Item("51").Capturado Then
                WC.Item("51").Total = WC.Item("51").Cap1
                WC.Item("51A").Total = 0
            End If

            If WC.Item("51A").Capturado Then
                WC.Item("51A").Total = WC.Item("51A").Cap1
                WC.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the voucher amount into deduction concept 53, or uses the captured Cap1. It must run
    ''' after p_45_ValesDespensa_FIN, as the main sequence does.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            'para recibos timbrados
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS

            If WC.Item("53").Capturado Then
                WC.Item("53").Total = WC.Item("53").Cap1
            Else
                ' A negative voucher total is floored at zero; otherwise 53 mirrors concept 45's
                ' Total, which is the unrounded value set by the voucher routine.
                If WC.Item("45").Total < 0 Then
                    WC.Item("53").Total = 0
                Else
                    WC.Item("53").Total = WC.Item("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the savings-fund refund in concept 54B. Captured input takes the first non-zero
    ''' cap. Otherwise it is both fund balances plus twice this calculation's concept 42 total,
    ''' minus what 54B already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                        ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                        ByVal mSALDOS As CLS_Saldos_Collection) As Object
        Try
            ' The annual accumulation is read before the capture test, but only the computed path
            ' subtracts it.
            Dim AA As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim WC As CLS_CONCEPTO = mCONCEPTOS.Item("54B") 'Tipo 48
            Dim WCS As CLS_Collection_Conceptos = mCONCEPTOS

            If WC.Capturado = True Then
                If WC.Cap1 <> 0 Then
                    WC.Total = WC.Cap1
                ElseIf WC.Cap2 <> 0 Then
                    WC.Total = WC.Cap2
                ElseIf WC.Cap3 <> 0 Then
                    WC.Total = WC.Cap3
                Else
                    WC.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    ' Example: balances of 5000 and 5000, concept 42 at 200 and an accumulation of
                    ' 1000 give 5000 + 5000 + 400 - 1000 = 9400.
                    WC.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (WCS.Item("42").Total * 2) - AA
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee in concept 58. It is the captured Cap1, or a fixed parameter amount
    ''' for the qualifying companies, or 3 percent of the daily wage per vigente day for category S
    ''' workers elsewhere. Nothing is charged when DVIG is zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try

            'DETERMINACION DE CALCULO DE CUOTA SINDICAL PARA FINIQUITOS
            '
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            Dim WA As CLS_Collection_Conceptos = mANUALES

            Dim pSalarioMinimo As Double
            Dim pDiasVig As Double

            ' The zone minimum wage is read but not used in the fee formulas.
            pSalarioMinimo = gPARAMS02.SalarioMinimoZona

            ' Zeroing first means every path that sets nothing leaves the fee at zero.
            WC.Item("58").Total = 0

            If WC.Item("58").Capturado Then
                WC.Item("58").Total = WC.Item("58").Cap1
            Else
                ' A worker with no vigente days pays no computed fee; only captured input can
                ' charge one.
                If WC.Item("DVIG").Total <> 0 Then
                    'Categoria sindicalizado y cuota configurada en paramsnomsp02 para las companias aplicables,
                    'o compania 005 con sucursal diferente a 005
                    '
                    If (WT.CategoriaFactor.Trim = "S") And _
                       (gPARAMS02.CuotaSindicalMonto <> 0) And _
                       ((WT.ClaveCompania.Trim <> "001") And (WT.ClaveCompania.Trim <> "002") And (WT.ClaveCompania.Trim <> "003") And (WT.ClaveCompania.Trim <> "004") And (WT.ClaveCompania.Trim <> "006") And (WT.ClaveCompania.Trim <> "012") And (WT.ClaveCompania.Trim <> "009")) Or _
                       (WT.ClaveCompania.Trim = "005" And WT.ClaveSucursal.Trim <> "005") Then
                        ' And binds tighter than Or in the test above. The company 005 clause
                        ' therefore stands on its own and applies without category S, and when
                        ' CuotaSindicalMonto is zero it sets a fee of zero.
                        WC.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Categoria sindicalizado
                        If WT.CategoriaFactor.Trim = "S" Then
                            ' Fee days are vigente plus pending days minus absences.
                            pDiasVig = WC.Item("DVIG").Total + WC.Item("DPEND").Total - WC.Item("DAUS").Total
                            ' Example: SueldoDiario 400 and 15 days give 400*0.03*15 = 180.
                            WC.Item("58").Total = WT.SueldoDiario * 0.03 * pDiasVig
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tops up the monthly life-insurance deduction in concept 58A to 69. This applies only for
    ''' companies 009 and 012, category S workers and at least one payroll day. Captured Cap1
    ''' overrides the top-up.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                            ByVal mANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try

            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WA As CLS_Collection_Conceptos = mANUALES
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            ' Company keys are compared after Trim as exact three-character strings.
            If WT.ClaveCompania.Trim = "009" Or WT.ClaveCompania.Trim = "012" Then
                If WT.CategoriaFactor.Trim = "S" And WC.Item("DNOM").Total >= 1 Then
                    If WC.Item("58A").Capturado Then
                        WC.Item("58A").Total = WC.Item("58A").Cap1
                    Else

                        ' Example: 40 already deducted this month gives 29. At 69 or more, Total
                        ' is not written and keeps its prior value.
                        If WA.Item("58A").AcumuladoMensual < 69 Then
                            WC.Item("58A").Total = 69 - WA.Item("58A").AcumuladoMensual
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tops up the monthly other-union deduction in concept 58B to 5 under the same company,
    ''' category and day conditions as 58A. Captured Cap1 overrides the top-up.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                           ByVal mANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try

            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WA As CLS_Collection_Conceptos = mANUALES
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR

            If WT.ClaveCompania.Trim = "009" Or WT.ClaveCompania.Trim = "012" Then
                If WT.CategoriaFactor.Trim = "S" And WC.Item("DNOM").Total >= 1 Then
                    If WC.Item("58B").Capturado Then
                        WC.Item("58B").Total = WC.Item("58B").Cap1
                    Else

                        ' Example: 2 already deducted this month gives 3. At 5 or more, Total is
                        ' left unchanged.
                        If WA.Item("58B").AcumuladoMensual < 5 Then
                            WC.Item("58B").Total = 5 - WA.Item("58B").AcumuladoMensual
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing insurance deduction in concept 66 only when concept 56 has a non-zero
    ''' total. Captured input takes the first non-zero cap. Otherwise it tops up the bimonthly
    ''' accumulation to the policy parameter.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mANUALES As Espirit.CLS_Collection_Conceptos) As Object
        Try


            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WA As CLS_Collection_Conceptos = mANUALES

            ' With concept 56 at zero the deduction is forced to zero, even if concept 66 was
            ' captured.
            If WC.Item("56").Total <> 0 Then
                If WC.Item("66").Capturado Then
                    If WC.Item("66").Cap1 <> 0 Then
                        WC.Item("66").Total = WC.Item("66").Cap1
                    ElseIf WC.Item("66").Cap2 <> 0 Then
                        WC.Item("66").Total = WC.Item("66").Cap2
                    ElseIf WC.Item("66").Cap3 <> 0 Then
                        WC.Item("66").Total = WC.Item("66").Cap3
                    Else
                        WC.Item("66").Total = WC.Item("66").Cap1
                    End If
                Else

                    ' Example: policy 15 with 10 already accumulated in the bimester gives 5. At
                    ' or above the policy amount the deduction is zero.
                    If WA.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        WC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - WA.Item("66").AcumuladoBimestral
                    Else
                        WC.Item("66").Total = 0
                    End If

                End If
            Else
                WC.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the overdraft deduction in concept 99 only from captured Cap1; otherwise Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            If WC.Item("99").Capturado = True Then
                WC.Item("99").Total = WC.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO

            Dim vFechaInicialCalculo As Date
            Dim vFechaFinalCalculo As Date
            Dim vtAusentismos As DataTable
            Dim vRowAusentismos() As DataRow
            Dim vSelectNo As String

            Dim WDiasIncapacidad As Integer = 0
            Dim WDiasInhabiles As Integer = 0

            Dim PDiasIncap As Integer = 0

            ' Captured Cap1 replaces the count entirely.
            If WC.Item("DINCAP").Capturado Then
                WC.Item("DINCAP").Total = WC.Item("DINCAP").Cap1
            Else

                ' Only the value "A" selects the cut-off dates; any other value uses the period's
                ' own start and end.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    vFechaInicialCalculo = WP.FechaCorteInicial
                    vFechaFinalCalculo = WP.FechaCorteFinal
                Else
                    vFechaInicialCalculo = WP.FechaInicial
                    vFechaFinalCalculo = WP.FechaFinal
                End If

                ' A last movement date inside the window moves its start forward, so days before
                ' the movement are not counted.
                If WT.FechaUltimoMov >= vFechaInicialCalculo And _
                         WT.FechaUltimoMov <= vFechaFinalCalculo Then
                    vFechaInicialCalculo = WT.FechaUltimoMov
                End If

                ' When the worker has no absence table, the count stays zero and DINCAP is set to
                ' zero.
                vtAusentismos = WT.GetAusentismos
                If Not vtAusentismos Is Nothing Then
                    ' Each matching row counts as one day; the filter uses DataTable date literals
                    ' in month-first form.
                    vSelectNo = "(fecha_ausentismo>=#" & Format(vFechaInicialCalculo, "MM/dd/yyyy") & "#) AND" & _
                                " (fecha_ausentismo<=#" & Format(vFechaFinalCalculo, "MM/dd/yyyy") & "#) AND" & _
                                " (tipo_ausentismo IN ('I'))"
                    vRowAusentismos = vtAusentismos.Select(vSelectNo)
                    PDiasIncap = vRowAusentismos.Length
                End If
                WC.Item("DINCAP").Total = PDiasIncap


            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified-absence days in concept DIASF from the global absence table by worker
    ''' key, when PagoVigencia is "NO". Payroll type "1" is capped at six days. With any other
    ''' PagoVigencia value, DIASF keeps whatever it held.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            Dim vFechaInicialCalculo As Date
            Dim vFechaFinalCalculo As Date

            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim vRowFaltas() As DataRow
            Dim vDiasFaltas As Integer = 0

            If WC.Item("DIASF").Capturado Then
                WC.Item("DIASF").Total = WC.Item("DIASF").Cap1
            Else

                ' The comparison is exact and case-sensitive, so only "NO" enables the count.
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialCalculo = WP.FechaCorteInicial
                        vFechaFinalCalculo = WP.FechaCorteFinal
                    Else
                        vFechaInicialCalculo = WP.FechaInicial
                        vFechaFinalCalculo = WP.FechaFinal
                    End If

                    If WT.FechaUltimoMov >= vFechaInicialCalculo And _
                             WT.FechaUltimoMov <= vFechaFinalCalculo Then
                        vFechaInicialCalculo = WT.FechaUltimoMov
                    End If

                    ' Single quotes in the key are doubled so the key stays inside the filter's
                    ' string literal.
                    Dim vWhere As String = "(cve146='" & WT.Clave.Trim.Replace("'", "''") & "')"

                    ' The filter matches only the worker key, so every row for this worker in the
                    ' table is counted regardless of the window computed above.
                    vRowFaltas = gdtFALTAS.Select(vWhere)
                    vDiasFaltas = vRowFaltas.Length

                    ' Example: 8 rows for payroll type "1" become 6; other payroll types keep the
                    ' full count.
                    If (WT.ClaveTipoNomina.Trim = "1" And vDiasFaltas > 6) Then
                        vDiasFaltas = 6
                    End If

                    ' Cap1 and Total both receive the count, so a later run sees a non-zero Cap1
                    ' but still recounts unless Capturado is set.
                    WC.Item("DIASF").Cap1 = vDiasFaltas
                    WC.Item("DIASF").Total = vDiasFaltas

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vigente days in concept DVIG from the worker's worked days minus vacation days. A
    ''' non-SA worker in a month-end period is capped at 15 when PagoConfianza is on. A non-zero
    ''' Cap1 or a capture replaces the calculation. DVAC must already be set because it is
    ''' subtracted here.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                             ByVal mSALDOS As CLS_Saldos_Collection, _
                                             ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Dim pMesesAntiguedad As Integer = 0
        Try
            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WP As Espirit.CLS_PERIODO = mPERIODO
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS

            ' A non-zero Cap1 counts as an override even when Capturado is false.
            If (WC.Item("DVIG").Cap1 <> 0 Or WC.Item("DVIG").Capturado) Then
                WC.Item("DVIG").Total = WC.Item("DVIG").Cap1
            Else
                ' Without PagoConfianza, every worker gets worked days minus vacation days with no
                ' 15-day cap.
                If gPARAMS02.PagoConfianza Then
                    If WT.TipoTrabajador.Trim <> "SA" And WP.IsMesFin() Then
                        ' Example: a 16-day period, 16 worked days and 3 vacation days give 15 - 3
                        ' = 12. With 15 worked days the cap does not apply and the result is 15 -
                        ' 3 = 12 as well.
                        If WP.Dias >= 15 And WT.DiasTrabajados > 15 Then
                            WC.Item("DVIG").Total = 15 - WC.Item("DVAC").Total
                        Else
                            WC.Item("DVIG").Total = (WT.DiasTrabajados - WC.Item("DVAC").Total)
                        End If
                    Else
                        WC.Item("DVIG").Total = (WT.DiasTrabajados - WC.Item("DVAC").Total)
                    End If
                Else
                    WC.Item("DVIG").Total = (WT.DiasTrabajados - WC.Item("DVAC").Total)
                End If
            End If
            ' The floor keeps vacation days larger than worked days from producing a negative
            ' DVIG.
            If WC.Item("DVIG").Total < 0 Then
                WC.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days in concept DAUS for the cut-off window over the types F, I, O, P, R, S
    ''' and PE, then subtracts them from DVIG. It must run after DVIG is set. A second run would
    ''' subtract again, because DVIG is reduced in place.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                              ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                                              ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                                              ByVal mSALDOS As CLS_Saldos_Collection, _
                                              ByVal mTIEMPoEXTRA As CLS_TiempoExtra_Collection) As Object
        Try
            'METODO PARA DIAS AUSENTISMOS DEL PERIODO DE CORTE

            Dim WFeAus As DataTable

            Dim WAusentismos As DataRow()
            Dim fen As Date
            Dim ini As Date
            Dim pAusentismos As String
            Dim vNumDiasAusentismos As Integer
            Dim vMesentero As Integer
            Dim ano_actu As Integer

            Dim WT As CLS_TRABAJADORc = mTRABAJADOR
            Dim WC As CLS_Collection_Conceptos = mCONCEPTOS
            Dim WP As Espirit.CLS_PERIODO = mPERIODO

            'DEFINO DIA ULTIMO MES CONSIDERANDO UNA DIFERENCIA DE UN MES EN LOS VALES DE DESPENSA
            'AUNQUE EL EJERCICIO TENGA UNA DIFERENCIA DE UN MES .. LAS QUINCENAS SE CALCULAN EN
            'EL MES EN CURSO; SIN EMBARGO LOS VALES DE DESPENSA SON PAGADOS UNA QUINCENA MAS
            'TARDE; YA QUE SE DETERMINAN POR DIAS TRABAJADOS EN EL MES ANTERIOR AL CIERRE DE NOMINA
            'EJEMPLO: SI SE CIERRA NOMINA EL 15 DE FEBRERO (1/2 DE FEBRERO) Y EL 30 DE FEBRERO (2/2 DE FEBRERO) EN
            'DICHAS QUINCENAS SE CALCULAN LAS PERCEPCIONES (SUELDO,FONACOT,FAC ETC) Y DESCUENTOS (PENSIONES,FONACOT
            'IMSS, ISPT ETC) QUE DETERMINEN EL PAGO CORRECTO AL TRABAJADOR; SIN EMBARGO LOS VALES DE DESPENSA
            'SE CALCULAN CON DIAS TRABAJADOS EN EL MES ANTERIOR (ENERO) Y SE PAGAN EN EL MES SIGUIENTE ( PRIMERA QUINCENA
            ' DE SIGUIENTE MES) CON DESCUENTO DE DIAS FALTAN INCIDIDAS EN EL MES EN CURSO.

            'MES ANTERIOR


            vMesentero = CInt(WP.FechaCorteFinal.Month.ToString) - 1
            ano_actu = WP.FechaCorteFinal.Year.ToString

            If vMesentero <= 0 Then
                vMesentero = 12
                ano_actu = ano_actu - 1
            End If
            ini = "23" & "/" & vMesentero & "/" & ano_actu


            'MES ACTUAL
            fen = "22" & "/" & WP.FechaCorteFinal.Month.ToString & "/" & WP.FechaCorteFinal.Year.ToString

            WFeAus = WT.GetAusentismos
            If Not WFeAus Is Nothing Then
                ' The window is always the cut-off dates here, without the TipoCorte choice used
                ' by the incapacity and absence counters.
                pAusentismos = "(fecha_ausentismo>=#" & Format(WP.FechaCorteInicial, "MM/dd/yyyy") & "#) AND" & _
                                " (fecha_ausentismo<=#" & Format(WP.FechaCorteFinal, "MM/dd/yyyy") & "#) AND" & _
                                " (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                WAusentismos = WFeAus.Select(pAusentismos)
                vNumDiasAusentismos = WAusentismos.Length
            End If

            ' DAUS is overwritten with this count, not added to; when there is no absence table
            ' the count is zero.
            WC.Item("DAUS").Total = 0

            WC.Item("DAUS").Total = vNumDiasAusentismos

            ' Example: DVIG 15 with 4 absences leaves 11.
            WC.Item("DVIG").Total -= WC.Item("DAUS").Total

            'NOTA // EL VALOR DE DIAS AUSENTISMO NO PUEDE SUPERAR LOS DIAS CALCULADOS EN CONCEPTO DVIG YA QUE
            'DICHO CALCULO DIAS VIGENTES ES APLICADO CON CUALQUIER TIPO DE DIA DE AUSENTISMO

            If WC.Item("DVIG").Total < 0 Then
                WC.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay in concept TOTA to whole units. The difference goes to concept REDO and
    ''' is added to deductions, so perceptions minus deductions still equals the rounded net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Espirit.CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        'determinacion de redondeo de sueldos
        Dim vCentavos As Double
        Dim vNeto As Double
        Try
            With mCONCEPTOS
                ' The net starts as perceptions minus deductions, so PERC and DEDU must already be
                ' totalled.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round rounds a .50 to the even whole number. Example: 8765.44 becomes 8765.
                vNeto = Math.Round(.Item("TOTA").Total, 0)
                vCentavos = .Item("TOTA").Total - vNeto
                vCentavos = Math.Round(vCentavos, 2)

                ' Example: REDO = 0.44 and DEDU grows by 0.44, so 10000 - 1235.00 = 8765. A net of
                ' 8765.60 rounds up to 8766 and gives a negative REDO of -0.40, which lowers DEDU
                ' instead.
                .Item("REDO").Total = vCentavos
                .Item("TOTA").Total = vNeto
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits indemnity 32, the 20-day indemnity 32A and seniority premium 33 into exempt and
    ''' taxable parts. The shared ceiling is 90 minimum wages per year of service. It fills the
    ''' ceiling in that order, so 32 is exempted first and 33 last. It must run after those three
    ''' concepts are computed, as ProcesarCalculoFiniquito does. The taxable parts are written only
    ''' to each concept's Gravado and are not added to PGR1 here.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As Espirit.CLS_PERIODO, _
                                               ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos) As Object
        Try
            ' Years of service round to a whole number with Math.Round, which sends a .5 to the
            ' even number: 7.5 becomes 8 and 6.5 becomes 6.
            Dim antiguedad As Integer = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            Dim pSueldoMinimo As Double = gPARAMS02.SalarioMinimoDf
            ' Zero years give a ceiling of zero, so any positive indemnity is fully taxable.
            Dim pLimitePrima As Double = pSueldoMinimo * 90 * antiguedad

            ' The three amounts are compared together against the ceiling before any single
            ' concept is exempted.
            Dim vBasePrimaExento As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Dim vIndemnizacion As Double = mCONCEPTOS.Item("32").Total
            Dim vIndemnizacion20Dias As Double = mCONCEPTOS.Item("32A").Total
            Dim vPrimaAntiguedad As Double = mCONCEPTOS.Item("33").Total
            Dim vExento32 As Double = 0
            Dim vExento32A As Double = 0
            Dim vExento33 As Double = 0

            ' When the combined amount is zero or negative, all three exempt amounts stay zero.
            If vBasePrimaExento > 0 Then
                If vBasePrimaExento <= pLimitePrima Then
                    vExento32 = vIndemnizacion
                    vExento32A = vIndemnizacion20Dias
                    vExento33 = vPrimaAntiguedad
                Else
                    ' Example: minimum 250 and 8 years give a ceiling of 180000. With 32 at
                    ' 150000, 32A at 50000 and 33 at 20000, the combined 220000 is over the
                    ' ceiling. 32 is under 180000, so EX32 = 150000.
                    If vIndemnizacion >= pLimitePrima Then
                        vExento32 = pLimitePrima
                    Else
                        vExento32 = vIndemnizacion
                        ' Continuing the example: 32A's 50000 exceeds the remaining 30000, so
                        ' EX32A = 30000. EX33 stays zero because the ceiling is used up.
                        If vIndemnizacion20Dias >= (pLimitePrima - vExento32) Then
                            vExento32A = pLimitePrima - vExento32
                        Else
                            vExento32A = vIndemnizacion20Dias
                            If vPrimaAntiguedad >= (pLimitePrima - vExento32 - vExento32A) Then
                                vExento33 = pLimitePrima - vExento32 - vExento32A
                            Else
                                vExento33 = vPrimaAntiguedad
                            End If
                        End If
                    End If
                End If
            Else
                vExento32 = 0
                vExento32A = 0
                vExento33 = 0
            End If

            ' The EX concepts get assigned values, not added ones, so rerunning the split gives
            ' the same result.
            mCONCEPTOS.Item("EX32").Total = vExento32
            mCONCEPTOS.Item("EX32A").Total = vExento32A
            mCONCEPTOS.Item("EX33").Total = vExento33

            mCONCEPTOS.Item("32").Exento = vExento32
            mCONCEPTOS.Item("32A").Exento = vExento32A
            mCONCEPTOS.Item("33").Exento = vExento33

            ' Gravado is each total minus its exempt part. Example: 32A gives 50000 - 30000 =
            ' 20000 taxable.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full finiquito calculation for one worker in a fixed order. Day counters come
    ''' first, then perceptions, which read DVIG, DVAC, SEPD and DAUS. The indemnity exempt split
    ''' follows, then perception totals, tax, deductions, provisions and final totals. Calls go
    ''' through Me, so overridden routines in a subclass take part. LiqPrestamos is passed only to
    ''' the fixed-deduction step. An exception that reaches the outer Catch stops every remaining
    ''' step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As Espirit.CLS_PERIODO, _
                          ByVal mCONCEPTOS As Espirit.CLS_Collection_Conceptos, _
                          ByVal mSALDOS As CLS_Saldos_Collection, _
                          ByVal mHORAsEXTRAS As CLS_TiempoExtra_Collection, _
                          ByVal mANUALES As Espirit.CLS_Collection_Conceptos, _
                          ByVal mFINIQUITO As CLS_FINIQUITO, _
                          ByVal LiqPrestamos As Boolean)
        Try

            With Me
                ' Faltas and incapacity are counted before the absence and vigente routines that
                ' may use them.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVIG comes after DVAC because vigente days are computed net of vacation days.
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day counter runs only for weekly periods; for other categories SEPD
                ' keeps whatever value it already holds, and vouchers and tax days still add it.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime runs before the Sunday premium and the vacation routines, and all of
                ' them add their taxable parts into PGR1 before tax is computed.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion must run before p_21_PRIMA_VACACIONAL_FIN_ because it
                ' seeds concept 21 with the vacation days and marks it captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The exempt split for 32, 32A and 33 runs only after all three amounts are set by
                ' the three calls above.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----GRUPO DE PERCEPCIONES QUE AFECTAN BASE GRAVABLE ISPT (PGR1) PARA NO IMSS
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Aplica percepciones Fijas señaladas en autorrizacion y cargadas por 27SP10
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' Perceptions are totalled here before the tax and deductions, and again near the
                ' end so that later changes are reflected.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Aplica Deducciones Fijas señaladas en autorrizacion y cargadas por 27SP10
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Parameter values 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN, and 2 uses
                ' d_51_ISPT_Proyecta. Any other value computes no tax in this step.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The housing credit deduction runs only when the worker has vigente days.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If

                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The housing insurance deduction is likewise skipped with no vigente days, and
                ' its own test on concept 56 then decides whether it charges anything.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions and deductions are totalled again after all deductions and
                ' provisions, so the electronic payroll step reads final totals.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
