' Computes the settlement (finiquito) payroll for one worker by filling a shared collection of
' concepts keyed by codes such as "10", "20A", "EX30" or "PGR1". Each routine reads the capture
' fields (Capturado, Cap1 to Cap3), the worker's daily wage and the global parameters in
' gPARAMS02, then writes a Total and, for many perceptions, an Exento and Gravado split, adding
' taxable parts into PGR1 and exempt parts into EX-prefixed concepts. ProcesarCalculoFiniquito
' runs the chain in a fixed order: incidence day counts, perceptions, indemnization exemptions,
' totals, deductions, provisions and the final net, and later steps read totals left by earlier
' ones. The routines in this class catch their own exceptions and show them in a message box, so a
' failure leaves that step's concepts partly written while the chain goes on.
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PAGOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ARIES.MOD_ARIES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement variant of CLS_PM_BAQ; the routines called by ProcesarCalculoFiniquito that are not
''' declared in this class resolve to the base class or to the imported modules. The functions here
''' assign no return value and work by changing the concept collections passed to them.
''' </summary>
Public Class CLS_PM_BAQ_fin : Inherits CLS_PM_BAQ

    Dim OPERACION As String

    ' TIEMPO EXTRA

    ''' <summary>
    ''' Aplicar Reglas : Horas extras Menor a 9 horas.
    ''' Regla 1.Toma el sueldo diario÷8×2×H.E.
    ''' Regla 2.Una vez limitadas a 3 horas extras se limita a 9 horas máximo al mes
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' dHEtrab is the daily base chosen per concept (UMA or minimum wage) and dHEimss is the
        ' overtime exemption cap derived from it; both are recomputed for concepts 10, 17 and 18,
        ' but the cap is shared, so exemptions already granted to 10 and 17 reduce what 18 may
        ' receive.
        Dim dHEtrab As Double
        Dim dHEimss As Double
        Dim dExentoEXT As Double
        Dim X As CLS_TRABAJADOR
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim nExtras As Integer

        Try
            C = mCONCEPTOS
            X = mTRABAJADOR
            P = mPERIODO

            ' Clears the double and triple overtime totals and the EX10 exemption before
            ' recalculating, so a repeated run does not reuse old amounts; PGR1 is not cleared
            ' here, only added to.
            C.Item("10").Total = 0
            C.Item("11").Total = 0
            C.Item("EX10").Total = 0

            ' nExtras doubles the exemption cap once the captured hours reach 9: Cap1 = 6 gives 1,
            ' so the cap is 5 daily bases; Cap1 = 12 gives 2, so the cap is 10 daily bases. It is
            ' taken from concept 10 only and reused for concepts 17 and 18.
            nExtras = IIf(C.Item("10").Cap1 < 9, _
             1, _
             2)

            ' Concept 10 is only computed when flagged as captured; otherwise its Total and EX10
            ' stay at the zero set above, and the 17 and 18 blocks read that zero EX10.
            If (C.Item("10").Capturado = True) Then

                '.....................................cap 1 = N° de veces el salario x Total
                If (C.Item("10").Cap1 <> 0 And C.Item("10").Cap2 = 0) Then
                    ' Cap1 is read as hours: daily wage / 8 gives the hourly rate, doubled for
                    ' double time. Example: wage 400 and Cap1 6 give 400 / 8 = 50, times 2 = 100,
                    ' times 6 = 600. When Cap1 and Cap2 are both set or both zero, neither branch
                    ' runs and Total stays zero.
                    C.Item("10").Total = X.SueldoDiario / 8 * 2 * C.Item("10").Cap1

                End If

                '..........................................Cap 2 = Cantidad Total
                If (C.Item("10").Cap1 = 0 And C.Item("10").Cap2 <> 0) Then
                    ' Cap2 is taken as the full amount with no wage arithmetic.
                    C.Item("10").Total = C.Item("10").Cap2

                End If

                ' Exento_UMA selects the UMA as the daily base, otherwise the minimum wage; IIf
                ' reads both parameters before choosing.
                dHEtrab = IIf(C.Item("10").Exento_UMA, _
                   gPARAMS02.UMA_Diario, _
                   gPARAMS02.SalarioMinimoDf)

                ' Cap = base x 5 x nExtras. Example: base 100 and nExtras 1 give 500; nExtras 2
                ' gives 1,000.
                dHEimss = dHEtrab * 5 * nExtras

                ' Workers earning at or below the minimum wage get the whole overtime exempt and
                ' nothing is added to PGR1; this comparison uses the minimum wage even when the
                ' exemption base is the UMA.
                If (X.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    C.Item("EX10").Total = C.Item("10").Total
                    C.Item("10").Exento = C.Item("10").Total
                    C.Item("10").Gravado = C.Item("10").Total - C.Item("10").Exento
                Else
                    ' Otherwise half of the overtime is exempt while that half fits the cap.
                    ' Example: Total 600 and cap 500: half is 300, within the cap, so EX10 and
                    ' Exento are 300 and the other 300 goes to PGR1.
                    If (C.Item("10").Total / 2 <= dHEimss) Then
                        C.Item("EX10").Total = C.Item("10").Total / 2
                        C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("10").Total / 2
                        C.Item("10").Exento = C.Item("10").Total / 2

                        C.Item("10").Gravado = C.Item("10").Total - C.Item("10").Exento
                    Else
                        ' Half exceeds the cap, so the exemption is the cap itself and the rest is
                        ' taxable. Example: Total 1,200 and cap 500: half 600 exceeds 500, so EX10
                        ' = 500 and PGR1 grows by 700.
                        C.Item("EX10").Total = dHEimss
                        C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("10").Total - dHEimss)
                        C.Item("10").Exento = dHEimss

                        C.Item("10").Gravado = C.Item("10").Total - C.Item("10").Exento
                    End If

                End If
            End If
            ' procesar concepto tiempo extra triple

            If (C.Item("11").Capturado = True) Then
                ' Triple time: hourly rate x 3 x Cap1 hours, with no Cap2 path and no exemption,
                ' so the whole amount goes to PGR1. Example: wage 400 and Cap1 2 give 50 x 3 x 2 =
                ' 300.
                C.Item("11").Total = X.SueldoDiario / 8 * 3 * C.Item("11").Cap1

                C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("11").Total
                C.Item("11").Exento = 0
                C.Item("11").Gravado = C.Item("11").Total - C.Item("11").Exento

            End If

            ' Concept 17 follows the pattern of concept 10, with Cap1 or Cap2 and the same
            ' half-exempt rule, but it draws on the cap left after EX10.
            If (C.Item("17").Capturado = True) Then     '...........concepto 17

                '.....................................cap 1 = N° de veces el salario x Total
                If (C.Item("17").Cap1 <> 0 And C.Item("17").Cap2 = 0) Then
                    ' Here Cap1 multiplies the full daily wage, not the hourly rate. Example: wage
                    ' 400 and Cap1 1 give 400 x 2 x 1 = 800.
                    C.Item("17").Total = X.SueldoDiario * 2 * C.Item("17").Cap1

                End If

                '..........................................Cap 2 = Cantidad Total
                If (C.Item("17").Cap1 = 0 And C.Item("17").Cap2 <> 0) Then
                    C.Item("17").Total = C.Item("17").Cap2

                End If

                ' The base is recomputed from concept 17's own Exento_UMA flag, so 17 can use a
                ' different base from 10 while still sharing the cap.
                dHEtrab = IIf(C.Item("17").Exento_UMA, _
                  gPARAMS02.UMA_Diario, _
                  gPARAMS02.SalarioMinimoDf)

                dHEimss = dHEtrab * 5 * nExtras
                If (X.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    C.Item("EX17").Total = C.Item("17").Total
                    C.Item("17").Exento = C.Item("17").Total
                    C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                Else
                    ' Half of 17 plus what 10 already took must fit the cap. Example: cap 500,
                    ' EX10 300, Total 800: 400 + 300 = 700 exceeds 500, so the else branch gives
                    ' EX17 = 500 - 300 = 200 and adds 800 - 200 = 600 to PGR1.
                    If (C.Item("17").Total / 2 + C.Item("EX10").Total <= dHEimss) Then
                        C.Item("EX17").Total = C.Item("17").Total / 2
                        C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("17").Total / 2
                        C.Item("17").Exento = C.Item("17").Total / 2
                        C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                    Else
                        ' The exemption is whatever remains of the cap after EX10.
                        C.Item("EX17").Total = dHEimss - C.Item("EX10").Total
                        C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("17").Total - C.Item("EX17").Total)
                        C.Item("17").Exento = dHEimss - C.Item("EX10").Total
                        C.Item("17").Gravado = C.Item("17").Total - C.Item("17").Exento
                    End If
                End If

            End If

            ' Concept 18 repeats the concept 17 calculation, Cap1 days times twice the daily wage,
            ' and competes for the same cap with both EX10 and EX17.
            If (C.Item("18").Capturado = True) Then '..............concepto 18

                '.....................................cap 1 = N° de veces el salario x Total
                If (C.Item("18").Cap1 <> 0 And C.Item("18").Cap2 = 0) Then
                    C.Item("18").Total = X.SueldoDiario * 2 * C.Item("18").Cap1

                End If

                '..........................................Cap 2 = Cantidad Total
                If (C.Item("18").Cap1 = 0 And C.Item("18").Cap2 <> 0) Then
                    C.Item("18").Total = C.Item("18").Cap2

                End If

                dHEtrab = IIf(C.Item("18").Exento_UMA, _
                  gPARAMS02.UMA_Diario, _
                  gPARAMS02.SalarioMinimoDf)

                dHEimss = dHEtrab * 5 * nExtras
                If (X.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    C.Item("EX18").Total = C.Item("18").Total
                    C.Item("18").Exento = C.Item("18").Total
                    C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                Else
                    ' Half of 18 must fit together with EX10 and EX17. Example: cap 500, EX10 200,
                    ' EX17 100, Total 600: 300 + 300 = 600 exceeds 500, so EX18 = 500 - 200 - 100
                    ' = 200 and PGR1 grows by 400.
                    If (C.Item("18").Total / 2 + C.Item("EX10").Total + C.Item("EX17").Total <= dHEimss) Then
                        C.Item("EX18").Total = C.Item("18").Total / 2
                        C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("18").Total / 2
                        C.Item("18").Exento = C.Item("18").Total / 2
                        C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                    Else
                        C.Item("EX18").Total = dHEimss - C.Item("EX10").Total - C.Item("EX17").Total
                        C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("18").Total - C.Item("EX18").Total)
                        C.Item("18").Exento = dHEimss - C.Item("EX10").Total - C.Item("EX17").Total
                        C.Item("18").Gravado = C.Item("18").Total - C.Item("18").Exento
                    End If

                    ' Keeps the EX18 total from going below zero when 10 and 17 have already used
                    ' the cap; the Exento and Gravado of 18 are written before this check.
                    If (C.Item("EX18").Total <= 0) Then
                        C.Item("EX18").Total = 0
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any error is only shown to the user; totals written before the failure stay in the
            ' collection and the caller continues with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ' PRIMA DOMINICAL
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sunday premium: the amount is count x daily wage x the PrimaDominical rate, and each
        ' counted day is exempt up to one daily base (UMA or minimum wage), the excess going to
        ' PGR1.
        Dim Cap1 As Double
        Dim Cap2 As Double
        Dim dPrimaDominical% ' Sdo Diario * Prima Dominical
        Dim dSalDiaMin As Double
        Dim dAuxPrimaDomImss# 'Prima Dominical no gravable
        Dim X As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS

        Try

            X = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            ' The concept is processed when flagged as captured or when either capture field is
            ' nonzero; Cap2 takes priority over Cap1.
            If (C.Item("19").Cap1 <> 0 Or C.Item("19").Cap2 <> 0 Or C.Item("19").Capturado = True) Then

                If (C.Item("19").Cap2 <> 0) Then                        ' Importe Prima Dominical
                    ' Cap2 is multiplied like a day count. Example: Cap2 2, wage 400 and rate 0.25
                    ' give 200; with base 100 the limit is 2 x 100 = 200, not exceeded, so all 200
                    ' is exempt.
                    C.Item("19").Total = C.Item("19").Cap2 * X.SueldoDiario * gPARAMS02.PrimaDominical

                    dSalDiaMin = IIf(C.Item("19").Exento_UMA, _
                      gPARAMS02.UMA_Diario, _
                      gPARAMS02.SalarioMinimoDf)

                    ' Taxable case. Example: Cap2 2, wage 800 and rate 0.25 give 400 against a
                    ' limit of 200, so EX19 = 200 and 200 is added to PGR1.
                    If (C.Item("19").Total > dSalDiaMin * C.Item("19").Cap2) Then
                        C.Item("EX19").Total = dSalDiaMin * C.Item("19").Cap2
                        C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("19").Total - dSalDiaMin * C.Item("19").Cap2)
                        C.Item("19").Exento = dSalDiaMin * C.Item("19").Cap2

                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento

                    Else
                        C.Item("EX19").Total = C.Item("19").Total
                        C.Item("19").Exento = C.Item("19").Total
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento

                    End If
                ElseIf (C.Item("19").Cap1 <> 0) Then ' Cap1 = cantidad Dias

                    ' The Cap1 path skips workers on the parameter exclusion lists for worker
                    ' type, department and job; InStr makes this a substring test, so a key counts
                    ' as excluded when it appears anywhere inside the list text. An exclusion
                    ' clears Capturado and leaves before any total is written.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, X.TipoTrabajador.Trim) <> 0 Then
                        C.Item("19").Capturado = False
                        Exit Function

                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, X.ClaveDepartamento.Trim) <> 0 Then
                        C.Item("19").Capturado = False
                        Exit Function

                    End If

                    If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, X.ClavePuesto.Trim) <> 0) Then
                        C.Item("19").Capturado = False
                        Exit Function

                    End If

                    ' A worker with either rest day on Sunday gets no premium through this path,
                    ' handled the same way as an exclusion.
                    If (X.Descanso1.Trim = "DOMINGO" Or X.Descanso2.Trim = "DOMINGO") Then
                        C.Item("19").Capturado = False
                        Exit Function

                    End If

                    ' Example: Cap1 3, wage 400 and rate 0.25 give 300; with base 120 the limit is
                    ' 360, not exceeded, so all 300 is exempt.
                    C.Item("19").Total = C.Item("19").Cap1 * X.SueldoDiario * gPARAMS02.PrimaDominical

                    dSalDiaMin = IIf(C.Item("19").Exento_UMA, _
                     gPARAMS02.UMA_Diario, _
                     gPARAMS02.SalarioMinimoDf)

                    If (C.Item("19").Total > dSalDiaMin * C.Item("19").Cap1) Then
                        C.Item("EX19").Total = dSalDiaMin * C.Item("19").Cap1
                        C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("19").Total - dSalDiaMin * C.Item("19").Cap1)
                        C.Item("19").Exento = dSalDiaMin * C.Item("19").Cap1

                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento

                    Else
                        C.Item("EX19").Total = C.Item("19").Total
                        C.Item("19").Exento = C.Item("19").Total
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento

                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are reported and swallowed; an early exit on an exclusion is not an error
            ' and shows nothing.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ' VACACIONES
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Vacation pay for the settlement: a captured value is paid as given, otherwise days
        ' accrued since the last anniversary (or a table value for settlement key F09) are priced
        ' at the daily wage. The day count is then published to DVAC and, when concept 21 has no
        ' capture, copied into 21 for the vacation premium.
        Dim X As CLS_TRABAJADORc = mTRABAJADOR
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim dCantidad   'numero de dias de vacaciones
        Dim dIntegracion%   'salario diario integrado

        Dim dCantidadVacPend  'Cantidad de dias de vacaciones pendientes
        Dim dCantidadDiasAniv As Integer ' Cantidad de dias del ultimo aniversario hasta el dia de baja
        Dim dPercepAntesIvacaciones As Double   ' monto de percepciones a aplicar el % de prima vacacional
        Dim dGravadoAntesIvacaciones As Double  ' monto de percepciones gravadas a aplicar el % de prima vacacional
        Dim dCantVacDiasProp As Double 'numero de dias proporcional de vacaciones que le corresponden al trabajador

        Dim CANTIDAD_Dvac As Double

        Try
            ' Captured path: Cap1 is a day count priced at the daily wage; when Cap1 is zero, Cap2
            ' is taken as the amount. The whole amount is taxable.
            If (C.Item("20A").Capturado = True) Then

                '.....................................cap 1 = N° de veces el salario x Total


                If (C.Item("20A").Cap1 <> 0) Then
                    C.Item("20A").Total = C.Item("20A").Cap1 * X.SueldoDiario
                Else

                    C.Item("20A").Total = C.Item("20A").Cap2

                End If

                C.Item("20A").Exento = 0
                C.Item("20A").Gravado = C.Item("20A").Total - C.Item("20A").Exento

            Else

                Dim dDiasAniv As Integer               'Dias pendientes
                Dim dDiasProp As Integer               'Dias proporcionales
                Dim dFactorVac As Double               'Factor de vacaciones

                Dim dFechaBajaAanterior As Date        'Fecha  que sirve de control para ingresar al if
                Dim dFechaInicioVac As Date            'Fecha inicio de vacaciones
                Dim dFechaFinVac As Date               'Fecha final de vacaciones

                ' Any settlement key other than F09, compared after trimming, uses the
                ' proportional accrual.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim dCantVacPend As Double = 0
                    ' Starts from the anniversary returned by fnUltimoAniversario for the hire
                    ' date; if that date lies after the leave date, it moves back one year so the
                    ' span ends on the leave date.
                    dFechaInicioVac = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < dFechaInicioVac Then
                        dFechaInicioVac = DateAdd(DateInterval.Year, -1, dFechaInicioVac)
                    End If

                    ' Inclusive day count: both the anniversary and the leave day count, so a span
                    ' that starts and ends on the same day gives 1.
                    dCantidadDiasAniv = DateDiff(DateInterval.Day, dFechaInicioVac, mFINIQUITO.FechaBaja) + 1

                    ' Daily accrual in vacation days. Example: 12 days of entitlement and 146 days
                    ' since the anniversary give 12 / 365 x 146 = 4.8 days; at wage 400 the total
                    ' is 1,920.
                    Dim dVacPorcentaje As Double = X.PrestacionVacaciones / 365

                    ' dCantVacPend is zero here, so the result is only the accrual since the
                    ' anniversary.
                    dCantVacDiasProp = dCantVacPend
                    dCantVacDiasProp = dCantVacDiasProp + dVacPorcentaje * dCantidadDiasAniv

                    Dim dTotalVac As Double = dCantVacDiasProp * X.SueldoDiario
                    Dim dPrimaVac As Double = (dTotalVac + C.Item("20A").Total) * (X.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days so that DVAC and concept 21 below
                    ' read that day count.
                    C.Item("20A").Cap1 = dCantVacDiasProp
                    C.Item("20A").Total = dTotalVac
                    C.Item("20A").Exento = 0

                    C.Item("20A").Gravado = C.Item("20A").Total - C.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    ' F09 path: completed years of service by integer division of the inclusive
                    ' day span by 365, with a minimum of 1. Example: 800 days give 800 \ 365 = 2
                    ' years; 200 days give 0, raised to 1.
                    dCantidadDiasAniv = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dCantidadDiasAniv = dCantidadDiasAniv \ 365
                    dCantidadDiasAniv = Convert.ToInt32(Decimal.Truncate(dCantidadDiasAniv))
                    dCantidadDiasAniv = IIf(dCantidadDiasAniv <= 0, 1, dCantidadDiasAniv)
                    dCantVacDiasProp = 0
                    Dim DATAROW As DataRow
                    ' The day count comes from the FactoresDiferentes lookup for the company with
                    ' the fixed arguments SAE and SA and the year count; when no table is returned
                    ' the days stay 0 and the total is 0.
                    Dim DT As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dCantidadDiasAniv)
                    If Not DT Is Nothing Then
                        ' Only the first row is read, and a null VACACIONES_DIF becomes 0 days; a
                        ' table with no rows makes Rows(0) throw, which the handler below reports,
                        ' leaving 20A, DVAC and 21 unchanged.
                        DATAROW = DT.Rows(0)
                        dCantVacDiasProp = IIf(Not IsDBNull(DATAROW.Item("VACACIONES_DIF")), DATAROW.Item("VACACIONES_DIF"), 0)
                    End If

                    C.Item("20A").Cap1 = dCantVacDiasProp
                    C.Item("20A").Total = dCantVacDiasProp * X.SueldoDiario
                    C.Item("20A").Exento = 0

                    C.Item("20A").Gravado = C.Item("20A").Total - C.Item("20A").Exento

                End If
            End If

            ' DVAC receives the day count held in Cap1, computed or captured;
            ' c_DVIG_DiasTrabajados_FIN subtracts it from days worked and
            ' p_45A_ComplementoVales_FIN_ adds it back into voucher days.
            mCONCEPTOS.Item("DVAC").Total = C.Item("20A").Cap1

            ' Concept 21 is seeded with the vacation days only when it has no capture flag and
            ' both Cap3 and Cap1 are zero, so a user-entered 21 is never overwritten; marking it
            ' captured sends p_21_PRIMA_VACACIONAL_FIN_ to its captured branch.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = C.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function


    ' VACACIONES
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Pays the outstanding vacation balance: a captured Cap1 is the day count; otherwise, when
        ' the settlement's PagaVac is SI, the balance, entitlement and duration come from the
        ' worker's row in the global balances table. The days are priced at the daily wage and
        ' fully taxable.
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, members written with a leading dot, such as
                        ' PagaVac and ClaveTrabajador, resolve against mFINIQUITO.
                        With mFINIQUITO

                            ' The counts are Integers, so a captured Cap1 with a fraction is
                            ' rounded on assignment, halves to even. Example: Cap1 2.5 becomes 2
                            ' and Cap1 3.5 becomes 4.
                            Dim SALDO As Integer = 0
                            Dim PRESTACION As Integer = 0
                            Dim DURACION As Integer = 0
                            Dim ROWS As DataRow()

                            ' With a capture, PRESTACION and DURACION stay 0, and the writes below
                            ' overwrite Cap2 and Cap3 with those zeros.
                            If mCONCEPTOS.Item("20B").Capturado = True Then
                                SALDO = mCONCEPTOS.Item("20B").Cap1

                            Else
                                If .PagaVac = "SI" Then

                                    ' Single quotes in the key are doubled so the DataTable filter
                                    ' expression stays valid.
                                    Dim FILTRO As String = "CLAVE_TRABAJADOR = '" & Replace(.ClaveTrabajador, "'", "''") & "'"

                                    ROWS = gdtVACACIONESSALDOS.Select(FILTRO)

                                    If ROWS.Length > 0 Then
                                        ' Only the first matching row is used; with no match all
                                        ' three values stay 0 and the concept pays nothing.
                                        SALDO = ROWS(0).Item("SALDO")
                                        PRESTACION = ROWS(0).Item("PRESTACION")
                                        DURACION = ROWS(0).Item("DURACION")

                                        mCONCEPTOS.Item("20B").Cap1 = SALDO
                                        mCONCEPTOS.Item("20B").Cap2 = PRESTACION
                                        mCONCEPTOS.Item("20B").Cap3 = DURACION

                                    End If
                                End If
                            End If

                            ' The capture fields are rewritten from the local values on every
                            ' path, so Cap1 ends up holding the rounded count.
                            mCONCEPTOS.Item("20B").Cap1 = SALDO
                            mCONCEPTOS.Item("20B").Cap2 = PRESTACION
                            mCONCEPTOS.Item("20B").Cap3 = DURACION
                            ' Example: 6 days at wage 400 give 2,400, all of it taxable.
                            mCONCEPTOS.Item("20B").Total = SALDO * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("20B").Exento = 0
                            mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total


                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ' PRIMA VACACIONAL + PRIMA VACACIONAL POR PER y PAGO DE PRIMA VACACIONAL

    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A capture flag, which p_20A_VacacionesProporcion sets when it seeds the vacation days,
        ' or a nonzero Cap3 sends the calculation to the captured routine after Cap2 is loaded
        ' from the worker's f_pvaca; otherwise the proportional routine runs. Both receive the
        ' same worker, period and collections.
        Dim X As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Try

            If C.Item("21").Capturado = True Or C.Item("21").Cap3 <> 0 Then

                C.Item("21").Cap2 = X.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(X, P, C, A)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(X, P, C, A)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ' AGUINALDO
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Year-end bonus (aguinaldo) for the settlement: a captured amount, or the proportional
        ' days of the year up to the leave date, less absences and incapacities, priced at the
        ' daily wage; then the exempt part is 30 daily bases less what was already exempted this
        ' year.
        Dim X As CLS_TRABAJADOR
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim dFechaInicio As Date        'fecha de inicio calculo de pago de aguinaldo
        Dim dCantidadDiasAtraso As Integer
        Dim dDiasProp As Integer         'Dias proporcionales
        Dim dFactorAguin As Double      'Factor de aguinaldo
        Dim dCantDiasBajaAnterior As Integer 'Cantidad de dias proporcional de aguinaldo
        Dim CANTIDAD_De12 As Double
        Dim dNodeducible As Double
        Dim dAcuAnual As Double

        Try
            X = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            ' Captured path: Cap1 and Cap2 are both taken as amounts, Cap1 first, with no wage
            ' multiplication.
            If C.Item("30").Capturado = True Then
                If C.Item("30").Cap1 <> 0 Then
                    C.Item("30").Total = C.Item("30").Cap1

                Else
                    If C.Item("30").Cap2 <> 0 Then
                        C.Item("30").Total = C.Item("30").Cap2

                    Else
                        C.Item("30").Total = 0

                    End If
                End If

            Else

                ' The bonus accrues from Jan 1 of the year of the leave date.
                dFechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                ' Workers hired during the leave year accrue from their hire date instead of the
                ' start of the year.
                If mFINIQUITO.FechaIngreso >= dFechaInicio Then
                    dFechaInicio = mFINIQUITO.FechaIngreso
                End If

                ' Al aguinaldo se le restan las incapacidades y ausentismos

                Dim dDiasad As Integer = 0
                Dim dDiasnc As Integer = 0
                Dim DT As DataTable
                Dim ROWS() As DataRow
                Dim FILTRO As String

                ' Absence types F, P, X and S inside the accrual span are subtracted; each
                ' matching row counts as one day.
                DT = X.GetAusentismos
                If Not DT Is Nothing Then
                    FILTRO = "(fecha_ausentismo>=#" & Format(dFechaInicio, "MM/dd/yyyy") & _
                    "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & _
                    "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    ROWS = DT.Select(FILTRO)
                    dDiasad = ROWS.Length
                End If


                ' Incapacities come from the global incapacity table filtered by worker key and
                ' span; these dates are written as quoted dd/MM/yyyy text, while the absence
                ' filter above uses #MM/dd/yyyy# date literals.
                If Not gdtINCAPACIDADES Is Nothing Then
                    FILTRO = "(CLAVE_TRABAJADOR = '" & Replace(X.Clave, "'", "''") & "') and (fecha>='" & _
                              Format(dFechaInicio, "dd/MM/yyyy") & "' and fecha<='" & _
                              Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                    ROWS = gdtINCAPACIDADES.Select(FILTRO)
                    dDiasnc = ROWS.Length
                End If


                ' Inclusive span minus absence and incapacity days. Example: 100 days in the span
                ' and 5 days off give 95; with an entitlement of 15 days, 15 / 365 x 95 = 3.904
                ' days, and at wage 400 the total is 1,561.64.
                dCantidadDiasAtraso = DateDiff(DateInterval.Day, dFechaInicio, mFINIQUITO.FechaBaja) + 1
                dCantidadDiasAtraso = dCantidadDiasAtraso - (dDiasad + dDiasnc)

                dFactorAguin = X.PrestacionAguinaldo / 365
                dCantDiasBajaAnterior = dCantidadDiasAtraso
                CANTIDAD_De12 = dFactorAguin * dCantDiasBajaAnterior * X.SueldoDiario

                ' Cap1 keeps the proportional day count and Total the amount.
                C.Item("30").Cap1 = dFactorAguin * dCantDiasBajaAnterior
                C.Item("30").Total = CANTIDAD_De12

            End If

            ' The yearly exemption is 30 daily bases, UMA or minimum wage according to the
            ' concept's Exento_UMA flag, and it applies to captured amounts too.
            dNodeducible = IIf(C.Item("30").Exento_UMA, _
              gPARAMS02.UMA_Diario * 30, _
              gPARAMS02.SalarioMinimoDf * 30)

            ' Exemption already granted this year (the EX30 annual accumulation) is subtracted and
            ' the remainder floored at 0. Example: base 100 gives 3,000; 1,000 already exempted
            ' leaves 2,000; a bonus of 2,500 then splits into 2,000 exempt and 500 taxable.
            dAcuAnual = mANUALES.Item("EX30").AcumuladoAnual
            dNodeducible = dNodeducible - dAcuAnual

            dNodeducible = IIf(dNodeducible < 0, 0, dNodeducible)

            ' Unlike the overtime and premium routines, this split does not add the taxable part
            ' to PGR1.
            If C.Item("30").Total > dNodeducible And dNodeducible > 0 Then
                C.Item("EX30").Total = dNodeducible

                C.Item("30").Exento = dNodeducible
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento


            ElseIf C.Item("30").Total <= dNodeducible And dNodeducible > 0 Then
                ' A bonus within the remaining limit is fully exempt.
                C.Item("EX30").Total = C.Item("30").Total
                C.Item("30").Exento = C.Item("30").Total
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento

            ElseIf dNodeducible = 0 Then
                ' No limit left: nothing is exempt and the whole bonus is taxable.
                C.Item("EX30").Total = 0
                C.Item("30").Exento = 0
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnization payment: a captured Cap1 is a day count priced at the daily wage and Cap2 an
    ''' amount; otherwise the settlement's amount, months or days fields are used, in that priority.
    ''' No exemption is set here; c_EXENTOS_INDEMNIZACION_ splits it later in the chain.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            If mCONCEPTOS.Item("32").Capturado = True Then
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("32").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                    Else
                        mCONCEPTOS.Item("32").Total = 0
                    End If
                End If
            Else
                ' An amount is converted back to days for Cap1. Example: 12,000 at wage 400 gives
                ' Cap1 30.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days each. Example: 3 months at wage 400 give Cap1 90 and
                    ' Total 36,000.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    ' When the amount, months and days are all zero, Cap1 and Total keep whatever
                    ' they held before.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    'INDEMNIZACION 
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Concept 32A: a captured day count or amount, or, when the settlement key is F03 or the
        ' worker's Antiguedad is at least 15, a rounded years-of-service figure multiplied by
        ' Antiguedad x 365 days and priced at the daily wage.
        Dim X As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim AntiguedadDeterminada As Double
        Dim Anualidad As Double
        Dim dSalDiaMin As Double

        Try

            X = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            dSalDiaMin = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", _
                gPARAMS02.UMA_Diario, _
                gPARAMS02.SalarioMinimoDf)


            ' Captured: Cap1 is a day count priced at the daily wage, Cap2 an amount, otherwise
            ' zero.
            If C.Item("32A").Capturado = True Then

                If (C.Item("32A").Cap1 <> 0) Then
                    C.Item("32A").Total = mTRABAJADOR.SueldoDiario * C.Item("32A").Cap1

                Else
                    If (C.Item("32A").Cap2 <> 0) Then
                        C.Item("32A").Total = C.Item("32A").Cap2

                    Else
                        C.Item("32A").Total = 0

                    End If

                End If

            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AntiguedadDeterminada = mFINIQUITO.AntiguedadDias
                    AntiguedadDeterminada = AntiguedadDeterminada / 365

                    ' Years are rounded up when the fractional part is 0.49 or more and kept with
                    ' their fraction otherwise. Example: 1,300 days give 3.5616 years, fraction
                    ' 0.56, so 4; 1,200 days give 3.2877, kept as is.
                    If (AntiguedadDeterminada - Convert.ToDouble(Decimal.Truncate(AntiguedadDeterminada))) >= 0.49 Then
                        AntiguedadDeterminada = Decimal.Truncate(AntiguedadDeterminada) + Decimal.One
                    Else
                        AntiguedadDeterminada = mFINIQUITO.AntiguedadDias / 365

                    End If

                    ' Cap1 = years x (Antiguedad x 365) days and Total = daily wage x Cap1.
                    ' Example: 4 years, Antiguedad 2 and wage 400 give Cap1 = 4 x 730 = 2,920 and
                    ' Total 1,168,000.
                    C.Item("32A").Cap1 = AntiguedadDeterminada * (mTRABAJADOR.Antiguedad * 365)
                    C.Item("32A").Total = mTRABAJADOR.SueldoDiario * C.Item("32A").Cap1
                End If


                ' This test is independent of the F03 check; when both hold, the same figures are
                ' computed again and overwrite the first. When neither holds, the uncaptured
                ' concept keeps its earlier Total.
                If (mTRABAJADOR.Antiguedad >= 15) Then
                    AntiguedadDeterminada = mFINIQUITO.AntiguedadDias
                    AntiguedadDeterminada = AntiguedadDeterminada / 365

                    If (AntiguedadDeterminada - Convert.ToDouble(Decimal.Truncate(AntiguedadDeterminada))) >= 0.49 Then
                        AntiguedadDeterminada = Decimal.Truncate(AntiguedadDeterminada) + Decimal.One
                    Else
                        AntiguedadDeterminada = mFINIQUITO.AntiguedadDias / 365

                    End If

                    C.Item("32A").Cap1 = AntiguedadDeterminada * (mTRABAJADOR.Antiguedad * 365)
                    C.Item("32A").Total = mTRABAJADOR.SueldoDiario * C.Item("32A").Cap1

                End If

            End If

            ' The whole amount is marked taxable here, whichever path produced it.
            C.Item("32A").Exento = 0
            C.Item("32A").Gravado = C.Item("32A").Total - C.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    'GRATIFICACION POR RETIRO
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 32B is only set when captured, with Cap1 taken as the amount; otherwise Total is
        ' left as it was and no exempt or taxable split is written.
        Try

            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    'PRIMA DE ANTIGUAEDAD 
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Seniority premium: the daily wage used is limited to twice the daily base, UMA when
        ' AplicaUma is SI and otherwise the minimum wage; no exempt or taxable split is written
        ' here.
        Dim dSalDiaMin As Double

        Try
            dSalDiaMin = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", _
                  gPARAMS02.UMA_Diario, _
                  gPARAMS02.SalarioMinimoDf)


            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' A captured Cap1 is a day count. Example: base 100 and wage 400: 400 exceeds
                    ' 200, so each day is paid at 200, and Cap1 12 gives 2,400.
                    If (mTRABAJADOR.SueldoDiario > dSalDiaMin * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (dSalDiaMin * 2)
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

                ' PRIMA DE ANTIGUAEDAD

                If (mTRABAJADOR.SueldoDiario > dSalDiaMin * 2) Then
                    ' Uncaptured: Total = limited wage x the settlement's PrimaAntiguedad x the
                    ' worker's Antiguedad, with Cap1 storing PrimaAntiguedad. Example: wage 150
                    ' and base 100: 150 is within 200, so the full wage is used.
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (dSalDiaMin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Punctuality bonus 40B: only a captured Cap1 replaces the Total, but whatever Total the
    ''' concept holds, captured or left by earlier steps, is added to PGR1 and marked fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try

            C = mCONCEPTOS
            X = mTRABAJADOR

            If C.Item("40B").Capturado = True Then
                C.Item("40B").Total = C.Item("40B").Cap1
            End If

            C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("40B").Total
            C.Item("40B").Exento = 0
            C.Item("40B").Gravado = C.Item("40B").Total - C.Item("40B").Exento


        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41A: a captured Cap2 amount takes priority over Cap1, and the captured
    ''' amount is copied into 53E; as with 40B, the current Total is added to PGR1 and fully taxable
    ''' even when not captured.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41A").Capturado = True Then
                        If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                        Else
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                        End If
                        mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                    End If

                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("41A").Total
                    mCONCEPTOS.Item("41A").Exento = 0
                    mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    '  PREMIO DE ASISTENCIA CONTROL DE CALIDAD

    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 41C pays Cap1 days at the daily wage when captured and copies that amount into
        ' 40B as fully taxable; only the 41C amount is added to PGR1 here.
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try

            C = mCONCEPTOS
            X = mTRABAJADOR


            If C.Item("41C").Capturado = True Then
                C.Item("41C").Total = C.Item("41C").Cap1 * X.SueldoDiario

                C.Item("40B").Total = C.Item("41C").Total
                C.Item("40B").Exento = 0
                C.Item("40B").Gravado = C.Item("40B").Total - C.Item("40B").Exento

            End If


            C.Item("PGR1").Total = C.Item("PGR1").Total + C.Item("41C").Total
            C.Item("41C").Exento = 0
            C.Item("41C").Gravado = C.Item("41C").Total - C.Item("41C").Exento


        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the worker's savings fund: a captured value is the first nonzero of Cap1, Cap2 and
    ''' Cap3, otherwise balance 54 plus the current contribution in concept 42. The whole amount is
    ''' exempt and EX44 is set to it, replacing any earlier value, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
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
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    'La liquidacion no toma los intereses que genera el fondo de ahorro acumulado.
                    'Si se toma en cuenta el re-ingreso del trabajador, lo cual aumenta el fondo de ahorro acumulado original.

                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Without balance 54, Total and Exento start from whatever the concept
                        ' already held before concept 42 is added.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Company side of the savings fund: same capture rule, or balance 54A plus concept 42, fully
    ''' exempt; the exemption is added to EX44, so after both fund routines EX44 holds their sum.
    ''' Example: 5,200 exempt from 44 and 5,200 from 44A leave EX44 at 10,400.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento

                Else
                    'La liquidacion no toma los intereses que genera el fondo de ahorro acumulado.
                    'Si se toma en cuenta el re-ingreso del trabajador, lo cual aumenta el fondo de ahorro acumulado original.

                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ' VALES DE DESPENSA
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Grocery vouchers: the amount is a captured Cap1 or daily wage x days worked x a voucher
        ' percentage, and the exemption limit is one daily base per day worked, measured together
        ' with the vouchers already accumulated this month.
        Dim X As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS

        Dim Cap1 As Double          ' Importe Diario
        Dim Cap2 As Double          ' Cantidad 
        Dim dDiario#           'Importe  mensual
        Dim Cantidad As Double    ' Cantidad de dias que le corresponden de vales
        Dim dDiasLaborados As Integer
        Dim dPrima As Double

        Dim dExento As Double            ' nExento que le corresponde.
        Dim dExentoImss%
        Dim dSuma2%             'importe sumado del precalculo de todas las percepciones gravadas y exentas
        Dim dSalDiaMin As Double

        X = mTRABAJADOR
        P = mPERIODO
        C = mCONCEPTOS
        A = mANUALES
        Dim dSueldoSM As Double

        Try

            dSueldoSM = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(X.Clave.Trim, P.Ejercicio, P.MesAcumula)
            dSueldoSM = dSueldoSM + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(X.Clave.Trim, P.Ejercicio, P.MesAcumula)

            ' Days worked come from DNOM whenever it is nonzero, from DVIG only when DNOM is zero,
            ' and are 0 when both are zero.
            If C.Item("DVIG").Total <> 0 And C.Item("DNOM").Total = 0 Then
                dDiasLaborados = C.Item("DVIG").Total
            ElseIf C.Item("DVIG").Total = 0 And C.Item("DNOM").Total <> 0 Then
                dDiasLaborados = C.Item("DNOM").Total
            ElseIf C.Item("DVIG").Total <> 0 And C.Item("DNOM").Total <> 0 Then
                dDiasLaborados = C.Item("DNOM").Total
            End If

            ' Seventh days and pending days are added. Example: DNOM 13, SEPD 2 and DPEND 0 give
            ' 15.
            dDiasLaborados = dDiasLaborados + C.Item("SEPD").Total + C.Item("DPEND").Total


            dSalDiaMin = IIf(C.Item("45").Exento_UMA, _
                      gPARAMS02.UMA_Diario, _
                      gPARAMS02.SalarioMinimoDf)

            ' 30 bases divided by 30 and multiplied by days is base x days. Example: base 100 and
            ' 15 days give a limit of 1,500.
            dDiario = dSalDiaMin * 30

            dDiario = dDiario / 30 * dDiasLaborados

            ' calcula importe capturado en CAP1 o sueldo diario por la tabla de vales
            Dim dPorcentajeDespensa As Double
            Cantidad = 0
            C.Item("45").Total = Cantidad

            ' A captured Cap1 is an amount; otherwise workers whose type starts with S use
            ' ValesDespensaSp and the rest ValesDespensaCp. Example: wage 400, 15 days and 0.1
            ' give 600.
            If (C.Item("45").Capturado = True) Then
                Cantidad = C.Item("45").Cap1
            Else
                If (Mid(X.TipoTrabajador.Trim, 1, 1) = "S") Then
                    dPorcentajeDespensa = gPARAMS02.ValesDespensaSp

                Else
                    dPorcentajeDespensa = gPARAMS02.ValesDespensaCp

                End If

                Cantidad = X.SueldoDiario * dDiasLaborados * dPorcentajeDespensa

            End If

            C.Item("45").Total = Cantidad

            ' The exempt split only runs for a nonzero amount with Cap2 at zero.
            If Cantidad <> 0 And C.Item("45").Cap2 = 0 Then
                'Si Excede del Límite Exento...


                If dDiario > 0 Then

                    ' Cantidad is limited to the limit when it plus the month's accumulated
                    ' vouchers exceed it, then rounded with fractions above 0.5 going up and
                    ' exactly 0.5 going down. Example: 600.5 becomes 600 and 600.6 becomes 601.
                    If Cantidad + A.Item("45").AcumuladoMensual > dDiario Then
                        Cantidad = dDiario
                    End If
                End If

                If (Cantidad - Convert.ToDouble(Decimal.Truncate(Cantidad))) > 0.5 Then
                    Cantidad = Decimal.Truncate(Cantidad) + Decimal.One
                Else
                    Cantidad = Decimal.Truncate(Cantidad)
                End If

                ' The exempt part is the full Total when Total plus the month's accumulated
                ' vouchers fits the limit, otherwise the whole limit. Example: Total 600,
                ' accumulated 0 and limit 1,500 give 600 exempt and nothing added to PGR1.
                dExento = IIf(C.Item("45").Total + A.Item("45").AcumuladoMensual <= dDiario, _
                      C.Item("45").Total, _
                      dDiario)
                ' The exemption is recorded under EX49, added into EXEN, and the rest of the 45
                ' Total goes to PGR1; the Exento and Gravado written are concept 49's.
                C.Item("EX49").Total = dExento

                C.Item("EXEN").Total = C.Item("EXEN").Total + C.Item("EX49").Total
                C.Item("PGR1").Total = C.Item("PGR1").Total + (C.Item("45").Total - C.Item("EX49").Total)
                C.Item("49").Exento = dExento

                C.Item("49").Gravado = C.Item("49").Total - C.Item("49").Exento

            End If

        Catch ex As Exception

            ' The message includes the worker key.
            MessageBox.Show("p_45_ValesDespensa_FIN " & X.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement 45A: only a captured value produces an amount. Cap2 is paid as is;
    ''' otherwise Cap1 is a monthly amount prorated over the current days worked and capped at 30
    ''' daily bases rounded to a whole number. The result is fully taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO

                            mCONCEPTOS.Item("45A").Total = 0
                            Dim dDiasLaborados As Double
                            Dim dDiasLaborados1 As Double
                            Dim dDiasLaborados2 As Double
                            mTRABAJADOR.LoadKardexBasico()

                            Dim DiasDelMes As Double = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                            ' Current-period days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO;
                            ' the same combination of monthly accumulations gives dDiasLaborados2,
                            ' and dDiasLaborados is their sum, while the proration below uses only
                            ' the current figure.
                            dDiasLaborados1 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            dDiasLaborados1 = dDiasLaborados1 - mCONCEPTOS.Item("DAUS").Total
                            dDiasLaborados1 = dDiasLaborados1 + mCONCEPTOS.Item("DIASO").Total

                            dDiasLaborados2 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            dDiasLaborados2 = dDiasLaborados2 - mANUALES.Item("DAUS").AcumuladoMensual
                            dDiasLaborados2 = dDiasLaborados2 + mANUALES.Item("DIASO").AcumuladoMensual

                            dDiasLaborados = dDiasLaborados1 + dDiasLaborados2

                            Dim dSalMin As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", _
                             gPARAMS02.UMA_Diario, _
                             gPARAMS02.SalarioMinimoDf)

                            Dim dDiario As Double
                            ' Example: base 100.5 gives 3,015; the rounding to a whole amount
                            ' matters only for fractional products.
                            dDiario = dSalMin * 30
                            dDiario = System.Math.Round(dDiario, 0)


                            If mCONCEPTOS.Item("45A").Capturado = True Then

                                If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                                Else
                                    ' Example: Cap1 900 and 10 current days give 900 / 30 x 10 =
                                    ' 300, below the cap.
                                    mCONCEPTOS.Item("45A").Total = ((mCONCEPTOS.Item("45A").Cap1) / 30) * dDiasLaborados1

                                    If mCONCEPTOS.Item("45A").Total > dDiario Then
                                        mCONCEPTOS.Item("45A").Total = dDiario
                                    End If
                                End If

                            End If

                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("45A").Total
                            mCONCEPTOS.Item("45A").Exento = 0
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box 49Y: a captured Cap1 is the amount; otherwise the balance stored under 64 is
    ''' paid when present, and Total is left as is when it is absent. No exempt or taxable split is
    ''' written.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
                    .Total = .Cap1

                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings box, 49Z, is only set from a captured Cap1.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
                    .Total = .Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Funcion para proyectar ISPT y SUBSIDIO al empleo
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal AplicaPagoSubs As Boolean)


        ' Overridable so a subclass can replace the tax projection; this version hands the ISR and
        ' employment-subsidy calculation, including whether the subsidy is paid, to
        ' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
        Try


            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Voucher deduction 53: a captured Cap1 is the amount; otherwise it equals the current 45
    ''' Total, with a negative 45 giving 0, so it must run after the voucher perception to see that
    ''' Total.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Total As Double         ' Cantidad
        Dim dProy As Double         'proyección de cuanto le correspondería al trabajador

        Try
            With mCONCEPTOS

                ' definiendo Cantidad del concepto
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund return deduction 54B: a captured value is the first nonzero of Cap1, Cap2 and
    ''' Cap3; otherwise, only when balance 54 exists, Total = balance 54 + balance 54A (0 if absent)
    ''' + twice concept 42 - the 54B amount already accumulated this year. Example: 5,000 + 5,000 +
    ''' 2 x 200 - 1,000 = 9,400. Without balance 54 Total is unchanged.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim Cantidad As Double
            Dim DevFondoAhorroTrabacumulado As Double
            DevFondoAhorroTrabacumulado = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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

                Else

                    'Se toma en cuenta el re-ingreso del trabajador, lo cual aumenta el fondo de ahorro acumulado original.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + _
                        mCONCEPTOS.Item("42").Total * 2 - DevFondoAhorroTrabacumulado
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Union fee 58: starts from zero; a captured Cap1 is used as is, otherwise it applies only
    ''' with nonzero DVIG and CategoriaFactor S, as the fixed CuotaSindicalMonto when that is
    ''' nonzero or else 3 percent of the wage over the period days.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dCantidadl As Double
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim P As CLS_PERIODO = mPERIODO
        Dim X As CLS_TRABAJADORc = mTRABAJADOR
        Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try
            Dim dSaldm As Double = IIf(C.Item("58").AplicaUma = "SI", _
                          gPARAMS02.UMA_Diario, _
                          gPARAMS02.SalarioMinimoDf)
            C.Item("58").Total = 0

            If C.Item("58").Capturado = True Then
                C.Item("58").Total = C.Item("58").Cap1
            Else
                If C.Item("DVIG").Total <> 0 Then

                    If X.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        C.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If X.CategoriaFactor.Trim = "S" Then
                            Dim dTotal0Q As Double

                            ' Cantidad de dias del periodo
                            dTotal0Q = C.Item("DVIG").Total + C.Item("DPEND").Total
                            ' Period days = DVIG + DPEND - DAUS. Example: 15 + 0 - 1 = 14 days at
                            ' wage 400 give 400 x 0.03 x 14 = 168.
                            dTotal0Q = dTotal0Q - C.Item("DAUS").Total
                            C.Item("58").Total = X.SueldoDiario * 0.03 * dTotal0Q

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    'SEGURO DE VIDA CROC
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Life insurance deduction 58A for category S workers of company keys 009 and 012 with at
        ' least one payroll day (DNOM): a captured Cap1 is used, otherwise the month is topped up
        ' to a total of 69. Example: 40 already deducted this month gives 29; at 69 or more, Total
        ' is not written.
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim P As CLS_PERIODO = mPERIODO
        Dim X As CLS_TRABAJADORc = mTRABAJADOR

        Try
            'Sólo es para el sindicalizado en la compañia croc
            If X.ClaveCompania.Trim = "009" Or X.ClaveCompania.Trim = "012" Then

                If X.CategoriaFactor.Trim = "S" And C.Item("DNOM").Total >= 1 Then

                    If C.Item("58A").Capturado = True Then
                        C.Item("58A").Total = C.Item("58A").Cap1
                    Else

                        If (A.Item("58A").AcumuladoMensual < 69) Then
                            C.Item("58A").Total = 69 - A.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    'OTROS DESCUENTOS SINDICAL CROC
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Same rule as 58A with a monthly total of 5. Example: 2 already deducted gives 3.
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim P As CLS_PERIODO = mPERIODO
        Dim X As CLS_TRABAJADORc = mTRABAJADOR


        Try
            'Sólo es para el sindicalizado en la compañia croc
            If X.ClaveCompania.Trim = "009" Or X.ClaveCompania.Trim = "012" Then

                If X.CategoriaFactor.Trim = "S" And C.Item("DNOM").Total >= 1 Then

                    If C.Item("58B").Capturado = True Then
                        C.Item("58B").Total = C.Item("58B").Cap1
                    Else
                        If (A.Item("58B").AcumuladoMensual < 5) Then
                            C.Item("58B").Total = 5 - A.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ' SEGURO DE VIVIENDA
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Housing insurance 66 applies only when the Infonavit credit concept 56 has a nonzero
        ' Total: a captured Cap1, or PolizaSeguroInfonavit minus what was already deducted in the
        ' bimester, floored at 0. Example: policy 15 and 10 deducted give 5. With 56 at zero the
        ' concept is set to 0.
        Dim X As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try
            If C.Item("56").Total <> 0 Then
                If C.Item("66").Capturado = True Then
                    C.Item("66").Total = C.Item("66").Cap1
                Else
                    If A.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        C.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - A.Item("66").AcumuladoBimestral
                    Else
                        C.Item("66").Total = 0
                    End If
                End If
            Else
                C.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------
    'NUMERO DE DIAS INCAPACIDAD ENFERMEDAD EN GENERAL.
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts incapacity days (absence type I): a captured Cap1 is used as is; otherwise the
        ' window is the cut dates when TipoCorteIncapacidades is A, or else the period dates, and
        ' it starts at the worker's last movement when that falls inside it.
        Dim X As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim dCont1 As Integer
        Dim dCont2 As Integer
        Dim dCad2 As String
        Dim RowsInc() As DataRow
        Dim dFechaIncDel As Date
        Dim dFechaIncAl As Date

        Try

            X = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO

            dCont1 = 0 : dCont2 = 0

            If C.Item("DINCAP").Capturado = True Then
                C.Item("DINCAP").Total = C.Item("DINCAP").Cap1
            Else
                ' Verificar si el calculo sera a mesanterior-mesactual/mesactual
                Dim AUX_FECHAINICIAL As Date = Nothing
                Dim AUX_FECHAFINAL As Date = Nothing

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    AUX_FECHAINICIAL = P.FechaCorteInicial
                    AUX_FECHAFINAL = P.FechaCorteFinal
                Else
                    AUX_FECHAINICIAL = P.FechaInicial
                    AUX_FECHAFINAL = P.FechaFinal
                End If

                'Ajuste para el cambio de sueldo sobre el periodo
                If X.FechaUltimoMov >= AUX_FECHAINICIAL And _
                       X.FechaUltimoMov <= AUX_FECHAFINAL Then
                    ' Example: in a 15-day window with a movement on day 10, only days 10 to 15
                    ' are counted.
                    AUX_FECHAINICIAL = X.FechaUltimoMov
                End If

                Dim dtAus As DataTable = X.GetAusentismos

                If Not dtAus Is Nothing Then

                    dCad2 = "(fecha_ausentismo>=#" & Format(AUX_FECHAINICIAL, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                     Format(AUX_FECHAFINAL, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                    ' Each matching absence row counts as one day; with no absence table the count
                    ' is 0.
                    RowsInc = dtAus.Select(dCad2)
                    dCont2 = RowsInc.Length
                End If

                C.Item("DINCAP").Total = dCont2
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absence days DIASF: a captured Cap1 is used as is; otherwise the count is
    ''' only made when PagoVigencia is NO, and with any other value DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_TRABAJADORc = mTRABAJADOR
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim P As CLS_PERIODO = mPERIODO

        Try

            Dim dCont1 As Integer = 0

            If C.Item("DIASF").Capturado = True Then
                C.Item("DIASF").Total = C.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Verificar si el calculo sera a mesanterior-mesactual/mesactual

                    Dim dCad1 As String
                    Dim RowsFalt() As DataRow
                    Dim AUX_FECHAINICIAL As Date = Nothing
                    Dim AUX_FECHAFINAL As Date = Nothing

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        AUX_FECHAINICIAL = P.FechaCorteInicial
                        AUX_FECHAFINAL = P.FechaCorteFinal
                    Else
                        AUX_FECHAINICIAL = P.FechaInicial
                        AUX_FECHAFINAL = P.FechaFinal
                    End If

                    'Ajuste para el cambio de sueldo sobre el periodo
                    If X.FechaUltimoMov >= AUX_FECHAINICIAL And X.FechaUltimoMov <= AUX_FECHAFINAL Then
                        AUX_FECHAINICIAL = X.FechaUltimoMov
                    End If

                    ' The count is every row of the global faltas table whose cve146 equals the
                    ' worker key, with quotes escaped for the filter.
                    dCad1 = "(cve146='" & X.Clave.Trim.Replace("'", "''") & "')"

                    Dim RowsFalt1() As DataRow = gdtFALTAS.Select(dCad1)
                    dCont1 = RowsFalt1.Length

                    ' Workers with payroll type 1 are limited to 6 days. Example: 8 rows give 6.
                    If (X.ClaveTipoNomina.Trim = "1") And (dCont1 > 6) Then
                        dCont1 = 6
                    End If

                    C.Item("DIASF").Cap1 = dCont1
                    C.Item("DIASF").Total = dCont1
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Days worked DVIG are the worker's DiasTrabajados less vacation days DVAC, so DVAC must be
    ''' set first; a captured flag or a nonzero Cap1 replaces the calculation with Cap1.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim X As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim dBajas As Integer = 0

        Try

            X = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            If (C.Item("DVIG").Cap1 <> 0 Or C.Item("DVIG").Capturado = True) Then
                C.Item("DVIG").Total = C.Item("DVIG").Cap1
            Else

                'Si se paga trabajadores de confianza
                If (gPARAMS02.PagoConfianza) Then
                    ' With PagoConfianza on, a non-SA worker in a month-closing period of at least
                    ' 15 days with more than 15 days worked is paid at most 15 days less vacation.
                    ' Example: DiasTrabajados 16 and DVAC 2 give 13; DiasTrabajados 12 and DVAC 2
                    ' give 10.
                    If (X.TipoTrabajador.Trim <> "SA") And P.IsMesFin Then
                        If P.Dias >= 15 And _
                            X.DiasTrabajados > 15 Then
                            C.Item("DVIG").Total = 15 - C.Item("DVAC").Total
                        Else
                            C.Item("DVIG").Total = X.DiasTrabajados - C.Item("DVAC").Total
                        End If
                    Else
                        C.Item("DVIG").Total = X.DiasTrabajados - C.Item("DVAC").Total
                    End If
                Else
                    'Dias de vigencia
                    C.Item("DVIG").Total = X.DiasTrabajados - C.Item("DVAC").Total
                End If
            End If

            ' A negative result, such as more vacation days than days worked, is raised to 0.
            If C.Item("DVIG").Total < 0 Then
                C.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' The message includes the worker key.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & X.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  Numero de dias de ausentismo
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence types F, I, O, P, R, S and PE within the period cut dates into DAUS and
        ' subtracts them from DVIG, floored at 0; because it subtracts from whatever DVIG holds,
        ' running it twice after one DVIG calculation subtracts twice.
        Dim X As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim DT As DataTable
        Dim RS() As DataRow
        Dim CADENA As String
        Dim dContDC As Integer
        Try

            X = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO

            'Verificando el mes para calcular el inicio y fin para la obtencion de los dias de descanso por
            'laborar
            Dim DIA As Date
            Dim MES As Integer
            Dim AÑO As Integer
            Dim MESN As Integer
            Dim AÑON As Integer
            Dim FECHA_INCIDENCIA As Date


            MES = P.FechaCorteFinal.Month.ToString
            AÑO = P.FechaCorteFinal.Year.ToString
            MESN = MES
            AÑON = AÑO

            MESN -= 1


            If MESN <= 0 Then
                MESN = 12
                AÑON -= 1
            End If

            DIA = "23/" & MESN & "/" & AÑON
            FECHA_INCIDENCIA = "22/" & P.FechaCorteFinal.Month.ToString & "/" & P.FechaCorteFinal.Year.ToString


            dContDC = 0
            DT = X.GetAusentismos
            If Not DT Is Nothing Then

                ' Each matching absence row is one day; with no absence table DAUS is 0.
                CADENA = "(fecha_ausentismo>=#" & Format(P.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                Format(P.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                RS = DT.Select(CADENA)
                dContDC = RS.Length

            End If
            C.Item("DAUS").Total = 0
            C.Item("DAUS").Total = dContDC

            ' Example: DVIG 15 and 3 absences give 12; DVIG 2 and 3 absences give 0.
            C.Item("DVIG").Total = C.Item("DVIG").Total - C.Item("DAUS").Total

            If C.Item("DVIG").Total < 0 Then
                C.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------
    ' TOTAL DE NOMINA EN EFECTIVO
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Rounds the net pay to a whole amount and books the difference as REDO, folding it into
        ' DEDU so that PERC - DEDU equals the rounded net.
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' AQUI Calculamos el total real del neto


                Dim TOTAL_REDONDEADO As Double = System.Math.Round(.Item("TOTA").Total, 0)
                ' Example: net 1,234.56 rounds to 1,235, REDO = -0.44 and DEDU drops by 0.44.
                ' Math.Round rounds exact halves to even, so 1,234.50 gives 1,234 and REDO 0.50.
                Dim REDONDEO As Double = .Item("TOTA").Total - TOTAL_REDONDEADO
                REDONDEO = Math.Round(REDONDEO, 2)

                .Item("REDO").Total = REDONDEO

                .Item("TOTA").Total = TOTAL_REDONDEADO

                ' Aquí modificamos el total de las deducciones sumando el redondeo 
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exemption split of the indemnization concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_; it has to run after 32, 32A, 32B and 33 hold their
    ''' totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Aplicar reglas
    ''' Procesar Finiquito
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)

        ' Order matters: incidence day counts come first, vacation days before days worked and
        ' days worked before payroll days, since later routines read these totals; settlement
        ' perceptions follow, then exempt and taxable totals, deductions starting with the ISR
        ' projection, provisions, and finally perceptions, deductions and the net.
        Try

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''' LEER DIAS y FECHAS DE AUSENTISMOS  ''''''''''' 

            'LECTURA DEL NÚMERO DE DÍAS PARA LA INCIDENCIA "FALTA INJUSTIFICADA"

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LECTURA DEL NÚMERO DE DÍAS PARA LA INCIDENCIA "INCAPACIDAD"
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LECTURA DE DÍAS PARA LA INCIDENCIA "PERMISO SOLIDARIO"
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LECTURA DEL NÚMERO DE DÍAS PARA LA INCIDENCIA "PERMISO"
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LECTURA DEL NÚMERO DE DÍAS PARA LA INCIDENCIA "RETARDO"
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LECTURA DEL NÚMERO DE DÍAS PARA LA INCIDENCIA "SUSPENSIÓN"
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Coleccionando los dias de ausentismo
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Lectura de ausentismos que en vez de poner injustificada se pone una "con permiso"
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NUMERO DE DIAS DE DESCANSO
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NUMERO DE DIAS DE DESCANSO por vacaciones
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NUMERO DE DIAS DE VACACIONES
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'DIAS TRABAJADOS DE VIGENCIA (Los días de incidencias no se restan a los días trabajados por el usuario)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' NUMERO DE DIAS DE NOMINA
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SEPTIMO DIA
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                ' The seventh day is only counted for weekly periods; other periods keep whatever
                ' SEPD held.
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' SUELDO DEL PERIODO
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'SEPTIMO DIA CAPTURADO 
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' CUARTO 02A  FALTA INJUSTIFICADA
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' CUARTO 02B  INCAPACIDAD
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 02E PERMISO SOLIDARIO
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 02F PERMISO SIN SUELDO
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 02G  RETARDO
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 02H  SUSPENSION
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 02I  PERMISO CON SUELDO
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 02P  PERMISO DE PATERNIDAD
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' COMISIONES
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' CUARTOS EXTRAS
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' DIAS PENDIENTES 
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' SUBSIDIO A FAVOR DEL TRABAJADOR
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' HORAS EXTRA''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS _
           , mHORAsEXTRAS)


            ' TURNOS DOBLES
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' PRIMA DOMINICAL
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' VACACIONES
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'VACACIONES PROPORCION AL TIEMPO DE SERVICIO
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'LIQUIDACION DEL SALDO DE VACACIONES
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' PRIMA VACACIONAL + PRIMA VACACIONAL POR PER y PAGO DE PRIMA VACACIONAL
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' OTRAS PERCEPCIONES 
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' AGUINALDO
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            ' INDEMNIZACION LIQUIDACION
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'INDEMNIZACION 20 DIAS POR AÑO
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'GRATIFICACION POR RETIRO
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PRIMA DE ANTIGUAEDAD INDEMNIZACION
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs right after all four indemnization concepts so the exemption split sees their
            ' totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''''''''''''''''''''''''''' PERCEPCIONES FIJAS INTEGRABLES '''''''''''''''''''''''''''''

            ''''''''''''''''''''''''''''''''' PREMIO PUNTUALIDAD '''''''''''''''''''''''''''''''
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ''''''''''''''''''''''''''''''''''''   PREMIO ASISTENCIA  '''''''''''''''''''''''''''''''
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ''''''''''''''''''''''''''''''''' FONDO DE AHORRO '''''''''''''''''''''''''''''''''''''''
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'LIQUIDACION DEL FONDO DE AHORRO DEL TRABAJADOR
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'LIQUIDACION DEL FONDO DE AHORRO DE LA EMPRESA
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ''''''''''''''''''''''''''''' VALES DE DESPENSA '''''''''''''''''''''''''''''''''''''''''
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'SUBSIDIO POR INCAPACIDAD
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PREVISION SOCIAL
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LIQUIDACION INTERESES CAJA
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' LIQUIDACION CAJA DE AHORRO TOTAL
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            'AJUSTE SUELDOS NETO DEL TRABAJADOR
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' INGRESAR PERCEPCIONES EXISTENTE 
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'Concepto de ajuste y reemplazo
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' NÚMERO DE PERCEPCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' CALCULANDO EXENTOS
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERCEPCIONES GRAVADAS
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' CALCULO DEDUCCIONES

            ' SALDO DE PRESTAMOS DE INFONAVIT FONACOT SINDICAL 
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS _
            , mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ''''''''''''' PROYECTA ISR FINIQUITO- PAGO SUBSIDIO ''''''''''''
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)


            'PAGO ISR REGLAMENTO 86
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'DESCUENTO DE ISR REGLAMENTO 79
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'Calculando IMSS
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' VALES DE DESPENSA SALDO
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' FONDO DE AHORRO SALDO
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            'PENSION ALIMENTICIA SALDO
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' INFONAVIT CREDITO SALDO
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' The Infonavit credit is only deducted when days worked are positive; the housing
                ' insurance below reads the credit's 56 Total.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            ' CUOTA SINDICAL
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'HOTELO PARA RESTAURANTE 
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' ANTICIPOS DE SUELDO
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Housing insurance shares the positive-days condition and depends on concept 56 left
            ' by the credit step.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                'SEGURO DE VIVIENDA
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If


            'Concepto de ajuste y reemplazo
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Provisions are computed once all perceptions and deductions are in place.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERCEPCIONES Y DEDUCCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed again here, after the deductions, so the totals include everything
            ' added since the first count.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTAL NETO
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Only exceptions that escape the called routines' own handlers reach here, and then
            ' the rest of the chain after the failing call is skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
