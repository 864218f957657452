' Computes the settlement pay of a leaving worker on top of CLS_CALDENOR, whose members are
' reached through Me. Every method here reads and writes entries of one CLS_COLLECTION_CONCEPTOS
' keyed by concept code. A captured entry (Capturado, Cap1 to Cap3) usually sets a total directly;
' otherwise the total is derived from daily wage, minimum wage, dates, absences or the
' CLS_FINIQUITO record. Taxable shares are added into PGR1, PGR2 or PGR3 and exempt shares into EX
' entries and EXEN, which later steps read. ProcesarCalculoFiniquito runs the steps in a fixed
' order, and each method catches its own exceptions and shows them in a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Formulas
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Public Class CLS_CALDENOR_fin
    Inherits CLS_CALDENOR

#Region "HORAS_EXTRAS_"
    Dim OPERACION As String
    ''' <summary>
    ''' Prices concepts 10 (double hours), 11 (triple hours), 17 and 18 (Cap1 daily wages at double
    ''' rate) and splits 10, 17 and 18 into exempt and taxable parts under one shared ceiling. The
    ''' ceiling is used in order: 10 first, then 17 with what EX10 left, then 18 with what EX10 and
    ''' EX17 left. Exempt parts go to EX10, EX17 and EX18 and then into EXEN; taxable parts are
    ''' added to PGR1. The mCONCEPTOSHrs collection is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mlLimiteSalarioMinimo As Double
                Dim mLimiteSalarioMinimoDoble As Double

                Dim mNumeroTiposDiasPagaEXTRA As Integer
                Dim mlTRABAJADOR As CLS_TRABAJADOR
                Dim mlPERIODO As CLS_PERIODO
                mlTRABAJADOR = mTRABAJADOR
                mlPERIODO = mPERIODO
                ' Totals of 10, 11 and EX10 restart at zero here; PGR1 and EXEN are not reset and
                ' only receive additions from this method.
                .Item("10").Total = 0 'Total HORAS EXTRAS
                .Item("11").Total = 0 'Total HORAS EXTRAS TERC
                .Item("EX10").Total = 0
                ' Cap1 of 10 is the number of double hours. Fewer than 9 keeps the factor at 1,
                ' and 9 or more sets it to 2, which doubles the exempt ceiling below. For example,
                ' 6 hours give 1 and 10 hours give 2.
                mNumeroTiposDiasPagaEXTRA = IIf(.Item("10").Cap1 < 9, 1, 2) '1 = DOBLE     2 = TRIPLE
                If .Item("10").Capturado = True Then
                    ' The minimum wage comes from the base-class helper for this worker and
                    ' period. It is both the threshold for full exemption and the unit of the
                    ' ceiling.
                    mlLimiteSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                    ' The ceiling is five minimum wages times the factor. With a minimum of 250,
                    ' factor 1 gives 1,250 and factor 2 gives 2,500. The blocks for 17 and 18
                    ' recompute the same value.
                    mLimiteSalarioMinimoDoble = mlLimiteSalarioMinimo * 5 * mNumeroTiposDiasPagaEXTRA
                    If .Item("10").Cap1 <> 0 Then
                        ' The hourly rate is the daily wage over an 8-hour day, paid double. A
                        ' daily wage of 400 and 6 hours give 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = (mlTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    Else
                        ' With no hours captured, Cap2 is taken as the amount itself.
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' A worker earning at most the minimum wage has the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mlTRABAJADOR.SueldoDiario <= mlLimiteSalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt when that half fits the ceiling. An
                        ' amount of 600 gives 300 exempt and adds 300 to PGR1 when the ceiling is
                        ' 1,250.
                        If .Item("10").Total / 2 <= mLimiteSalarioMinimoDoble Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the ceiling, exactly the ceiling is exempt and the
                            ' rest is taxable. An amount of 3,000 with a ceiling of 1,250 sets
                            ' EX10 to 1,250 and raises PGR1 by 1,750.
                            .Item("EX10").Total = mLimiteSalarioMinimoDoble
                            .Item("PGR1").Total += (.Item("10").Total - (mLimiteSalarioMinimoDoble))
                            .Item("10").Exento = (mLimiteSalarioMinimoDoble)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado = True Then 'TRIPLE
                    ' Triple hours use the same hourly rate times 3 and are fully taxable: 400 / 8
                    ' × 3 × 2 hours = 300 added to PGR1.
                    .Item("11").Total = (mlTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado = True Then
                    mlLimiteSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                    mLimiteSalarioMinimoDoble = mlLimiteSalarioMinimo * 5 * mNumeroTiposDiasPagaEXTRA
                    If .Item("17").Cap1 <> 0 Then
                        ' Concept 17 is priced by days, not hours: daily wage × 2 × Cap1. A wage
                        ' of 400 and Cap1 of 1 give 800.
                        .Item("17").Total = mlTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If mlTRABAJADOR.SueldoDiario <= mlLimiteSalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared with 10, so half of 17 plus what EX10 already took
                        ' must fit. With a ceiling of 1,250, EX10 of 300 and 17 worth 2,000: 1,000
                        ' + 300 exceeds 1,250, so EX17 is 950 and PGR1 grows by 1,050.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mLimiteSalarioMinimoDoble Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = (mLimiteSalarioMinimoDoble) - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mLimiteSalarioMinimoDoble - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    mlLimiteSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                    mLimiteSalarioMinimoDoble = mlLimiteSalarioMinimo * 5 * mNumeroTiposDiasPagaEXTRA
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = mlTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If mlTRABAJADOR.SueldoDiario <= mlLimiteSalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 gets only what remains after EX10 and EX17, under the same
                        ' half-or-remainder rule.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mLimiteSalarioMinimoDoble Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mLimiteSalarioMinimoDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mLimiteSalarioMinimoDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
                ' EXEN gathers exempt amounts from many concepts, so this method only adds to it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            ' The failure is shown to the user and swallowed. The caller continues with whatever
            ' entries were already written before the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PRIMA_DOMINICAL_"


    ''' <summary>
    ''' Prices concept 19 from one of three inputs, in priority order: Cap3 as an open amount, Cap2
    ''' as a count of Sundays, or Cap1 as a count of Sundays with exclusions. The exempt part is at
    ''' most one minimum wage per Sunday; it goes to EX19 and then EXEN, and the excess goes to
    ''' PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc
            Dim mlPERIODO As CLS_PERIODO
            mlTRABAJADOR = mTRABAJADOR
            mlPERIODO = mPERIODO
            With mCONCEPTOS
                Dim mDIAS As Double = .Item("DVIG").Total - .Item("DAUS").Total
                Dim mSalarioMinimo As Double
                ' The concept is calculated when any capture field is non-zero, even if Capturado
                ' is false.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then
                    If (.Item("19").Cap3) <> 0 Then  'cantidad abierta
                        .Item("19").Total = (.Item("19").Cap3)
                        mSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                        ' In the open-amount branch the ceiling multiplies by Cap2. If Cap2 is
                        ' zero, the ceiling is zero and the whole amount takes the taxable route.
                        If .Item("19").Total > mSalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = mSalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))
                            .Item("19").Exento = mSalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf ((.Item("19").Cap2) <> 0) Then
                        ' The amount is Sundays × daily wage × the PrimaDominical parameter. Two
                        ' Sundays, a wage of 400 and a factor of 0.25 give 200. With a minimum
                        ' wage of 250 the ceiling is 500, so all 200 is exempt.
                        .Item("19").Total = (.Item("19").Cap2 * mlTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        mSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                        If .Item("19").Total > mSalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = mSalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))
                            .Item("19").Exento = mSalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf ((.Item("19").Cap1) <> 0) Then
                        ' A worker whose type, department or position key appears in the
                        ' configured exclusion text gets no premium; InStr searches for the key as
                        ' a substring of that text. Leaving here also skips the EXEN addition at
                        ' the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mlTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mlTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mlTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function
                        ' A worker with Sunday as either rest day also gets no premium from the
                        ' Cap1 route.
                        If mlTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mlTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                        .Item("19").Total = (.Item("19").Cap1 * mlTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        mSalarioMinimo = GetSalarioMinimo_(mlTRABAJADOR, mlPERIODO)
                        ' Here the ceiling counts the Cap1 Sundays, so 3 Sundays at a minimum of
                        ' 250 allow up to 750 exempt.
                        If .Item("19").Total > mSalarioMinimo * .Item("19").Cap1 Then
                            .Item("EX19").Total = mSalarioMinimo * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap1))
                            .Item("19").Exento = mSalarioMinimo * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' EX19 is added to EXEN whether or not this call set it.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "VACACIONES"
    ''' <summary>
    ''' Sets vacation pay 20A and its day count, then passes those days to DVAC and to concept 21,
    ''' so the premium routine that runs next can use them. A capture is taken as is. Otherwise,
    ''' settlement keys other than F09 pay days earned since the last anniversary, and F09 looks the
    ''' days up by whole years of seniority.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        ' A captured Cap1 is a number of days at the daily wage, and Cap2 is an
                        ' amount. Either one is fully taxable and added to PGR1.
                        .Item("20A").Total = .Item("20A").Cap1 * mlTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Settlement key F09 takes the table lookup further down; any other key takes
                    ' the proportional count.
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        '5.5 SE PAGAN LAS VACACIONES EN PROPORCION DE LOS DIAS LABORADOS A PARTIR DEL ULTIMO ANIVERSARIO
                        Dim FD As Double = 0
                        ' The anniversary is derived from the hire date. If the leaving date falls
                        ' before it, the previous year's anniversary is used so the span stays
                        ' positive.
                        Dim mlFECHA_ULTIMO_ANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        Dim vDIF As Integer 'Numero de DIAS DESDE EL ULTIMO ANIVERSARIO
                        Dim mlDiasCOMPLETOS As Double = 0
                        Dim mlDiasPROPORCION As Double = 0
                        Dim mlVacacionesFINIQUITOS As Double = 0
                        Dim mlTotalPagoVacacionesFINIQUITO As Double = 0
                        Dim mlPrimaVacacionalFINIQUITO As Double = 0
                        If mFINIQUITO.FechaBaja < mlFECHA_ULTIMO_ANIVERSARIO Then mlFECHA_ULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, mlFECHA_ULTIMO_ANIVERSARIO)
                        ' Days are counted inclusively, so an anniversary on 1 March and leaving
                        ' on 31 March give 31.
                        vDIF = (DateDiff(DateInterval.Day, mlFECHA_ULTIMO_ANIVERSARIO, mFINIQUITO.FechaBaja) + 1)
                        ' The daily accrual is the yearly vacation entitlement spread over 365
                        ' days.
                        mlVacacionesFINIQUITOS = mlTRABAJADOR.PrestacionVacaciones / 365
                        mlDiasCOMPLETOS = FD
                        ' With 12 days a year and 146 days elapsed: 12 / 365 × 146 = 4.8 days. At
                        ' a wage of 400 that pays 1,920. FD stays zero, so the day count is only
                        ' this proportion.
                        mlDiasPROPORCION = (mlVacacionesFINIQUITOS * vDIF)
                        mlDiasCOMPLETOS = mlDiasCOMPLETOS + mlDiasPROPORCION
                        mlTotalPagoVacacionesFINIQUITO = (mlDiasCOMPLETOS * mlTRABAJADOR.SueldoDiario)
                        mlPrimaVacacionalFINIQUITO = (mlTotalPagoVacacionesFINIQUITO + .Item("20A").Total) * (mlTRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' Cap1 is overwritten with the computed days so that DVAC and concept 21
                        ' read them below.
                        .Item("20A").Cap1 = mlDiasCOMPLETOS
                        .Item("20A").Total = mlTotalPagoVacacionesFINIQUITO
                        .Item("PGR1").Total += mlTotalPagoVacacionesFINIQUITO
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        'Cancela todos los dias de Prima Vacacional por Vacaciones y Guarda el Pago de Prima Vacacional Proporcional
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False
                        '5.6 NO SE PAGAN VACACIONES
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        '5.7 RENUNCIA INFORMAL O NO APARECE Y SE PAGAN VACACIONES EN 
                        Dim mlTotalPagoVacacionesFINIQUITO As Double = 0
                        Dim FactorAntiguedad As Integer
                        Dim DifFactores As DataTable
                        Dim RowDiferencias As DataRow
                        ' Seniority in days, counted inclusively from hire date to leaving date.
                        FactorAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' FactorAntiguedad is an Integer, so assigning the quotient rounds it to
                        ' the nearest whole number, with ties to even. 900 days give 2.47, stored
                        ' as 2; 950 days give 2.60, stored as 3. The truncation that follows acts
                        ' on that rounded value.
                        FactorAntiguedad = (FactorAntiguedad / 365)
                        FactorAntiguedad = Convert.ToInt32(Math.Truncate(New Decimal(FactorAntiguedad)))
                        ' Seniority below one year is treated as one, so the lookup never asks for
                        ' year zero.
                        FactorAntiguedad = IIf(FactorAntiguedad <= 0, 1, FactorAntiguedad)
                        mlTotalPagoVacacionesFINIQUITO = 0
                        ' The lookup returns a table for the company and seniority, and only its
                        ' first row is read. A DBNull VACACIONES_DIF counts as zero days. An empty
                        ' table makes Rows(0) throw, which ends in the message box.
                        DifFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", FactorAntiguedad)
                        If Not DifFactores Is Nothing Then
                            RowDiferencias = DifFactores.Rows(0)
                            mlTotalPagoVacacionesFINIQUITO = IIf(Not IsDBNull(RowDiferencias("VACACIONES_DIF")), RowDiferencias("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = mlTotalPagoVacacionesFINIQUITO
                        ' Days from the table are paid at the daily wage, with a zero exempt part.
                        .Item("20A").Total = mlTotalPagoVacacionesFINIQUITO * mlTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC carries the vacation days, captured or computed, into later day sums such
                ' as those in 45A and the tax method.
                mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 takes the 20A days only when it has no Cap3, no Cap1 and is not
                ' captured. The non-F09 path clears 21 above, so there it is refilled unless a
                ' Cap3 exists, and is then marked captured. That makes p_21 take its captured
                ' route.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PRIMA_VACACIONAL_"

    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium routines of the base
    ''' class. Because 20A can mark 21 as captured with its vacation days, this must run after 20A.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "AGUINALDO_"

    ''' <summary>
    ''' Computes aguinaldo concept 30 and then splits it. The exempt share is limited to 30 minimum
    ''' wages a year, less what was already exempted this year; it goes to EX30, and the rest goes
    ''' to PGR2. Captured values skip the day count but still pass through the split.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mlTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlTotalPagoAguinaldoPropor As Double

            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Here a captured Cap1 is an amount, not days as in 20A.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        '7.5 SE PAGA EL AGUINALDO EN PROPORCIN A LOS DAS LABORADOS DEL 01 DE ENERO AL DA DE BAJA EN LA EMPRESA
                        '7.6 NO SE PAGA AGUINALDO
                        Dim FDC As Integer = 0
                        Dim vDIF As Integer 'Numero de DIAS DESDE 01/01/AÑO SELECCIONADO A LA FECHA DE SALIDA
                        Dim mlDiasCOMPLETOS As Integer = 0
                        Dim mlAguinaldoFINIQUITOS As Double = 0
                        Dim FechaDesdeSeguro As Date
                        Dim mlTotalPagoAguinaldoFINIQUITO As Double = 0
                        ' The window starts on 1 January of the leaving year.
                        FechaDesdeSeguro = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        '7.2.2  Se pagara el aguinaldo proporcionalmente a los das trabajados del Ejercicio
                        '7.2.3  Se pagara el aguinaldo proporcionalmente desde su ingreso del Ejercicio, ya que ingresaron a la empresa durante el mismo
                        '7.3  Se pagara la Parte Proporcional de los das laborados que aparecen en el Sistema de Tiempo Extra dentro del Ejercicio Fiscal
                        ' Workers hired during the year count from their hire date.
                        If mFINIQUITO.FechaIngreso >= FechaDesdeSeguro Then
                            FechaDesdeSeguro = mFINIQUITO.FechaIngreso
                        End If
                        ' Absence rows come from the worker. Each row of type F, P, X or S inside
                        ' the window removes one day; if no table is returned, no days are
                        ' removed.
                        Dim DvacTRAB As DataTable = mlTRABAJADOR.GetAusentismos()
                        If DvacTRAB IsNot Nothing Then
                            ' Dates are written as MM/dd/yyyy between # signs, the literal format
                            ' DataTable.Select reads regardless of culture.
                            Dim vcadenaSeleccionQw As String = "(fecha_ausentismo>=#" & Format(FechaDesdeSeguro, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Dim DvacDO() As DataRow = DvacTRAB.Select(vcadenaSeleccionQw)
                            FDC = DvacDO.Length
                        End If
                        ' A window from 1 January to 31 March is 89 days by DateDiff; minus 4
                        ' absences gives 85; the inclusive +1 gives 86. A leaving date before the
                        ' window start gives zero days.
                        vDIF = (DateDiff(DateInterval.Day, FechaDesdeSeguro, mFINIQUITO.FechaBaja))
                        vDIF = vDIF - FDC
                        If mFINIQUITO.FechaBaja >= FechaDesdeSeguro Then
                            vDIF = vDIF + 1
                        Else
                            vDIF = 0
                        End If
                        ' With 15 bonus days a year, 86 days earn 15 / 365 × 86 ≈ 3.53 days, about
                        ' 1,413.70 at a wage of 400. Cap1 keeps the days and Total keeps the
                        ' amount.
                        mlAguinaldoFINIQUITOS = mlTRABAJADOR.PrestacionAguinaldo / 365
                        mlDiasCOMPLETOS = vDIF
                        mlTotalPagoAguinaldoFINIQUITO = ((mlAguinaldoFINIQUITOS * mlDiasCOMPLETOS) * mlTRABAJADOR.SueldoDiario)
                        .Item("30").Cap1 = mlAguinaldoFINIQUITOS * mlDiasCOMPLETOS
                        .Item("30").Total = mlTotalPagoAguinaldoFINIQUITO
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        '7.7 RENUNCIA INFORMAL O NO APARECE Y SE PAGA EL AGUINALDO EN PROPORCION A LO TRABAJADO EN EL ULTIMO AO
                        Dim mlTotalPagoAguinaldoFINIQUITO As Integer = 0
                        Dim FactorAntiguedad As Integer
                        Dim DifFactores As DataTable
                        Dim RowDiferencias As DataRow
                        ' Uses the same inclusive day count, Integer rounding and one-year minimum
                        ' as the vacation lookup.
                        FactorAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        FactorAntiguedad = (FactorAntiguedad / 365)
                        FactorAntiguedad = Convert.ToInt32(Math.Truncate(New Decimal(FactorAntiguedad)))
                        FactorAntiguedad = IIf(FactorAntiguedad <= 0, 1, FactorAntiguedad)
                        mlTotalPagoAguinaldoFINIQUITO = 0

                        DifFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", FactorAntiguedad)
                        If Not DifFactores Is Nothing Then
                            RowDiferencias = DifFactores.Rows(0)
                            mlTotalPagoAguinaldoFINIQUITO = IIf(Not IsDBNull(RowDiferencias("AGUINALDO_DIF")), RowDiferencias("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = mlTotalPagoAguinaldoFINIQUITO
                        .Item("30").Total = mlTotalPagoAguinaldoFINIQUITO * mlTRABAJADOR.SueldoDiario
                    End If
                End If
                ' The exempt limit is 30 minimum wages, less the aguinaldo already exempted this
                ' year, and never below zero. A minimum of 250 gives 7,500; with 2,000 already
                ' exempt, the limit is 5,500.
                mlTotalPagoAguinaldoPropor = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mlTotalPagoAguinaldoPropor = mlTotalPagoAguinaldoPropor - mANUALES.Item("EX30").AcumuladoAnual
                mlTotalPagoAguinaldoPropor = IIf(mlTotalPagoAguinaldoPropor < 0, 0, mlTotalPagoAguinaldoPropor)
                ' A bonus of 6,000 against that limit sets EX30 to 5,500 and adds 500 to PGR2. A
                ' bonus within the limit is fully exempt and adds zero.
                If .Item("30").Total > mlTotalPagoAguinaldoPropor Then
                    .Item("EX30").Total = mlTotalPagoAguinaldoPropor
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mlTotalPagoAguinaldoPropor
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

#End Region
#Region "INDEMNIZACION"
    ''' <summary>
    ''' Sets indemnity concept 32 without splitting it, and adds nothing to the PGR totals. For keys
    ''' other than F05, a capture wins. Otherwise the settlement record supplies, in order of
    ''' precedence, a fixed amount, months, days or seniority days. For F05 the same sources apply,
    ''' but Cap3 is the daily rate and the capture flag is not consulted. c_EXENTOS_INDEMNIZACION_
    ''' sets its exempt part later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If Not .Cap1 = 0 Then
                        ' A captured Cap1 counts days at the daily wage; Cap2 and Cap3 are
                        ' amounts.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is kept as the total, and Cap1 is back-filled with the
                        ' equivalent days. For example, 12,000 at a wage of 400 is 30 days.
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / (mTRABAJADOR.SueldoDiario))
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are converted at 30 days each, so 3 months are 90 days, or 36,000
                        ' at a wage of 400.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' In this branch Cap3 stands in for the worker's daily wage in every
                        ' source.
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / (.Cap3))
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * (.Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * (.Cap3)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * (.Cap3)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
#End Region
#Region "INDEMNIZACION_20_DIAS_AÑO_"
    ''' <summary>
    ''' When nothing is captured, computes concept 32A for settlement key F03 or for an Antiguedad
    ''' of 15 or more. The whole amount is added to PGR3 with no exempt part.
    ''' c_EXENTOS_INDEMNIZACION_, which runs later, rewrites only its Exento, Gravado and EX32A.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try


            Dim FD As Double
            Dim mSalarioMinimo As Double
            With mCONCEPTOS
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        ' Captured Cap1 and Cap2 are both plain amounts here.
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        FD = mFINIQUITO.AntiguedadDias
                        ' Converts seniority days to years. A fractional part of 0.49 or more
                        ' rounds up to the next whole year, and a smaller one keeps the fraction.
                        ' 1,000 days are 2.74 years and become 3; 800 days are 2.19 years and stay
                        ' 2.19.
                        FD = (FD / 365)
                        If FD - Math.Truncate(New Decimal(FD)) >= 0.49 Then
                            FD = Math.Truncate(New Decimal(FD)) + 1
                        Else
                            FD = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        ' Cap1 becomes the rounded years × the worker's Antiguedad × 365, and the
                        ' amount is that figure at the daily wage. With 3 and 2.74, Cap1 ≈ 3,000,
                        ' which is 1,200,000 at a wage of 400.
                        mCONCEPTOS.Item("32A").Cap1 = (FD * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    ' Both conditions can hold. This block then recomputes the same values, so the
                    ' result does not depend on which one matched.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        FD = mFINIQUITO.AntiguedadDias
                        FD = (FD / 365)
                        If FD - Math.Truncate(New Decimal(FD)) >= 0.49 Then
                            FD = Math.Truncate(New Decimal(FD)) + 1
                        Else
                            FD = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = (FD * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                ' The full total goes to PGR3, including when it was captured or left unchanged
                ' because neither condition held.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "INDEMNIZACION"
    ''' <summary>
    ''' For concept 32B, only a capture sets the total, using Cap1 before Cap2. Whatever total the
    ''' entry holds is then added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If Not mCONCEPTOS.Item("32B").Cap1 = 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf Not mCONCEPTOS.Item("32B").Cap2 = 0 Then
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
#Region "PRIMA_ANTIGUEDAD_"
    ''' <summary>
    ''' Prices concept 33 on the daily wage, capped at twice the zone minimum wage. No PGR total is
    ''' touched here; c_EXENTOS_INDEMNIZACION_ sets its exempt share later.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim FD As Double
            Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
            With mCONCEPTOS
                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then
                        ' A captured Cap1 counts days. With a minimum of 250 the cap is 500, so a
                        ' worker earning 600 gets Cap1 × 500 and one earning 450 gets Cap1 × 450.
                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (mSalarioMinimo * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If .Item("33").Cap2 <> 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ' The settlement's seniority is rounded to whole years, up when the
                        ' fraction is 0.49 or more: 4.49 becomes 5, and 4.48 becomes 4.
                        FD = mFINIQUITO.Antiguedad
                        If FD - Math.Truncate(New Decimal(FD)) >= 0.49 Then
                            FD = Math.Truncate(New Decimal(FD)) + 1
                        Else
                            FD = Math.Truncate(New Decimal(FD))
                        End If
                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                            ' Cap1 records the premium days per year from the settlement. The
                            ' total is base wage × those days × years, for example 500 × 12 × 5 =
                            ' 30,000.
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * FD
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * FD
                        End If
                    End If
                    ' As in 32A, F03 and 15 or more can both hold; this block repeats the same
                    ' computation.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        FD = mFINIQUITO.Antiguedad
                        If FD - Math.Truncate(New Decimal(FD)) >= 0.49 Then
                            FD = Math.Truncate(New Decimal(FD)) + 1
                        Else
                            FD = Math.Truncate(New Decimal(FD))
                        End If
                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * FD
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * FD
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "PREMIO_PUNTUALIDAD_A_"
    ''' <summary>
    ''' A capture sets concept 40B to Cap1 as an amount. In every case its current total is added to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PREMIO_ASISTENCIA_"

    ''' <summary>
    ''' For 41A, Cap2 wins over Cap1 as an amount, and a captured value is copied into 53E. The
    ''' current total, captured or not, goes wholly to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41A").Capturado = True Then
                    If (.Item("41A").Cap2 <> 0) Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " P_41C_PREMIO_ASISTENCIA_CC_"

    ''' <summary>
    ''' Concept 41C is Cap1 days at the daily wage and is copied into 40B with no exempt share.
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier in the sequence, so it has already added 40B to
    ''' PGR1 before this copy. Only 41C's own total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mlTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "FONDO_AHORRO_TRABAJADOR_"
    ''' <summary>
    ''' Pays out savings-fund concept 44 entirely as exempt. A capture gives the amount (Cap1, then
    ''' Cap2, then Cap3). Otherwise the balance of saldo 54 is taken and this period's concept 42 is
    ''' added. EX44 is assigned, not accumulated.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' Without a 54 balance, the existing total is kept and 42 is added to it.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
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
    ''' Builds 44A like 44, from the saldo 54A balance plus concept 42. In the computed branch its
    ''' exempt amount is added to EX44; in the captured branch EX44 is replaced by it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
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
#End Region
#Region "VALES_DESPENSA_"

    ''' <summary>
    ''' Food vouchers: daily wage times voucher days times a factor. The exempt part is limited
    ''' to one minimum wage per voucher day for the month. The split goes on 45: its taxable rest
    ''' reaches PGR1 and its exempt part EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared before Try so the error handler can include the worker key in its message.
        Dim mlTRABAJADOr As CLS_TRABAJADORc = Nothing
        Try
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            mlTRABAJADOr = mTRABAJADOR
            Dim mlConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mlAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mlTRABAJADOr.Clave.Trim, mlPERIODO.Ejercicio, mlPERIODO.MesAcumula)
            Dim DiasMesActual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mlTRABAJADOr.Clave.Trim, mlPERIODO.Ejercicio, mlPERIODO.MesAcumula)

            DiasMesAnterior = DiasMesAnterior + DiasMesActual

            Dim mNumeroDias As Integer
            Dim mlSalarioMinimoDiario As Double
            Dim mLimiteSalarioMinimoMeTrabajador As Double
            Dim mlSalarioNetoIntegrado As Double

            Dim mlCz As Double
            Dim mlDzT As Double
            ' Voucher days come from DNOM whenever it is non-zero, and otherwise from DVIG. With
            ' both zero they start at zero. Assigning to an Integer rounds the value.
            If mlConceptos.Item("DVIG").Total <> 0 And mlConceptos.Item("DNOM").Total = 0 Then
                mNumeroDias = mlConceptos.Item("DVIG").Total 'Dias paga Vales
            ElseIf mlConceptos.Item("DVIG").Total = 0 And mlConceptos.Item("DNOM").Total <> 0 Then
                mNumeroDias = mlConceptos.Item("DNOM").Total 'Dias paga Vales
            ElseIf mlConceptos.Item("DVIG").Total <> 0 And mlConceptos.Item("DNOM").Total <> 0 Then
                mNumeroDias = mlConceptos.Item("DNOM").Total 'Dias paga Vales
            End If
            ' Seventh days and pending days are added, for example 15 + 2 + 1 = 18.
            mNumeroDias = mNumeroDias + mlConceptos.Item("SEPD").Total + mlConceptos.Item("DPEND").Total
            mlSalarioMinimoDiario = gPARAMS02.SalarioMinimoZona

            ' A month of 30 minimum wages, scaled back to the voucher days, is one minimum wage
            ' per day. A minimum of 250 and 18 days give a ceiling of 4,500.
            mLimiteSalarioMinimoMeTrabajador = (mlSalarioMinimoDiario * 30)
            mLimiteSalarioMinimoMeTrabajador = (mLimiteSalarioMinimoMeTrabajador / 30) * mNumeroDias
            mlSalarioNetoIntegrado = 0
            mlConceptos.Item("45").Total = mlSalarioNetoIntegrado
            ' A captured Cap1 is the voucher amount itself; the wage factor is not applied.
            If mlConceptos.Item("45").Capturado = True Then
                mlSalarioNetoIntegrado = mlConceptos.Item("45").Cap1
            Else
                ' Worker types whose first letter is S use the ValesDespensaSp factor, and others
                ' use ValesDespensaCp. A wage of 400, 18 days and a factor of 0.1 give 720.
                If Mid(mlTRABAJADOr.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mlDzT = gPARAMS02.ValesDespensaSp
                Else
                    mlDzT = gPARAMS02.ValesDespensaCp
                End If
                mlSalarioNetoIntegrado = mlTRABAJADOr.SueldoDiario * mNumeroDias * mlDzT
            End If
            mlConceptos.Item("45").Total = mlSalarioNetoIntegrado
            ' The split runs only for a non-zero amount with Cap2 of zero. Otherwise 45 keeps its
            ' total, and no exempt part is set here.
            If Not mlSalarioNetoIntegrado = 0 And mlConceptos.Item("45").Cap2 = 0 Then
                If mLimiteSalarioMinimoMeTrabajador > 0 Then
                    If (mlSalarioNetoIntegrado + mlAnuales.Item("45").AcumuladoMensual > mLimiteSalarioMinimoMeTrabajador) Then
                        mlSalarioNetoIntegrado = mLimiteSalarioMinimoMeTrabajador
                    End If
                End If
                ' Rounds to a whole amount, with fractions above 0.5 going up and exactly 0.5
                ' going down: 720.5 becomes 720, and 720.6 becomes 721.
                If mlSalarioNetoIntegrado - Math.Truncate(New Decimal(mlSalarioNetoIntegrado)) > 0.5 Then
                    mlSalarioNetoIntegrado = Math.Truncate(New Decimal(mlSalarioNetoIntegrado)) + 1
                Else
                    mlSalarioNetoIntegrado = Math.Truncate(New Decimal(mlSalarioNetoIntegrado))
                End If
                ' The whole voucher amount is exempt when it, plus this month's earlier
                ' vouchers, fits the ceiling: 600 + 500 is within 1500, so 600 is exempt and
                ' nothing goes to PGR1. Otherwise the exempt part is what the ceiling leaves
                ' after this month's earlier vouchers, never below 0.
                mlCz = IIf(((mlConceptos.Item("45").Total) + mlAnuales.Item("45").AcumuladoMensual <= mLimiteSalarioMinimoMeTrabajador), mlConceptos.Item("45").Total, Math.Max(0, mLimiteSalarioMinimoMeTrabajador - mlAnuales.Item("45").AcumuladoMensual))
                mlConceptos.Item("EX49").Total = mlCz
                mlConceptos.Item("EXEN").Total += mlConceptos.Item("EX49").Total
                ' PGR1 receives the total less the exempt part, so 720 with 300 exempt adds 420.
                mlConceptos.Item("PGR1").Total += (mlConceptos.Item("45").Total - mlConceptos.Item("EX49").Total)
                mlConceptos.Item("45").Exento = mlCz
                mlConceptos.Item("45").Gravado = mlConceptos.Item("45").Total - mlConceptos.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mlTRABAJADOr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets voucher complement 45A to zero, then sets it only from a capture. Cap2 is an amount;
    ''' Cap1 is a monthly amount prorated to the voucher days and capped at 30 minimum wages. The
    ''' result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim vTRABAJADOS As Double

                Dim vMESDIAS As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim vVALESDIAS As Double
                Dim vVALESDIASANUAL As Double
                Dim vDIFERENCIA As Double
                Dim vSBM As Double
                ' Voucher days are worked, vacation, seventh and pending days, less absences, plus
                ' DIASO days.
                vVALESDIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                vVALESDIAS -= .Item("DAUS").Total
                vVALESDIAS += .Item("DIASO").Total
                vVALESDIASANUAL = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                vVALESDIASANUAL -= mANUALES.Item("DAUS").AcumuladoMensual
                vVALESDIASANUAL += mANUALES.Item("DIASO").AcumuladoMensual
                vTRABAJADOS = vVALESDIAS + vVALESDIASANUAL
                vSBM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' The cap is 30 minimum wages rounded to a whole amount, so a minimum of 250 gives
                ' 7,500.
                vDIFERENCIA = vSBM * 30
                vDIFERENCIA = Math.Round(vDIFERENCIA, 0)
                If mCONCEPTOS.Item("45A").Capturado = True Then
                    If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                    Else
                        ' Category C prorates over a 30-day month; other categories use the
                        ' calendar days of the month holding the period start. 900 a month and 10
                        ' days in February give 300 for C and 321.43 otherwise.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * vVALESDIAS
                        Else
                            mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / vMESDIAS) * vVALESDIAS
                        End If
                        If mCONCEPTOS.Item("45A").Total > vDIFERENCIA Then
                            mCONCEPTOS.Item("45A").Total = vDIFERENCIA
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                mCONCEPTOS.Item("45A").Exento = 0
                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region
#Region "LIQUIDACION_CAJA_AHORRO_"

    ''' <summary>
    ''' For 49Y, a capture gives the amount (Cap1, Cap2, Cap3 in that order); otherwise the balance
    ''' of saldo 64 is taken. There is no exempt or taxable split, and no PGR total is touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
#End Region
#Region "LIQUIDACION_INTERESES_CAJA_AHORRO "

    ''' <summary>
    ''' Concept 49Z is set only from captures; without one its total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region
#Region "ISPT SUBSIDIO MENSUAL"
    ''' <summary>
    ''' Calcula el ISPT con SUBSIDIO
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mCzTotalMesACTUAL As Double
                Dim mlLimiteInferiorImpuestos As Double
                Dim mlCuotaFijaImpuestos As Double
                Dim mlFactorExcedenteImpuestos As Double
                Dim mlImpuestoMarginalImpuestos As Double

                Dim mlSubsidioAplicadoTotalCredito As Double
                Dim mSalarioNetoIntegrado As Double


                Dim mSecuencias As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                ' Days used to prorate a negative result: worked, vacation, seventh and pending
                ' days.
                Dim mlDiasTrabajosMes As Double = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)

                If mSecuencias <= 0 Then
                    mSecuencias = 1
                End If
                ' A captured PGR1 replaces the monthly base outright. Otherwise the base is this
                ' settlement's PGR1 plus the PGR1 already accumulated in the month. Only PGR1
                ' feeds the base in this method.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mCzTotalMesACTUAL = .Item("PGR1").Total
                Else
                    mCzTotalMesACTUAL = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' Tax and credit table rows are chosen by that monthly base.
                Dim mTABLAIMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mCzTotalMesACTUAL)
                Dim mTABLASUBSIDIOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mCzTotalMesACTUAL)
                Dim mTABLACREDITOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mCzTotalMesACTUAL)

                ' A captured IMP1 replaces the table calculation with Cap1.
                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    mlLimiteInferiorImpuestos = mTABLAIMPUESTOS.LimiteInferior
                    mlCuotaFijaImpuestos = mTABLAIMPUESTOS.CuotaFija
                    mlFactorExcedenteImpuestos = (mTABLAIMPUESTOS.Excedente / 100)
                    ' Monthly tax is (base − lower limit) × excess rate + fixed fee, less tax
                    ' already withheld this month. A base of 10,000, limit of 8,000, rate of 20%
                    ' and fee of 900 give 1,300; with 500 withheld, IMP1 is 800.
                    mlImpuestoMarginalImpuestos = (((mCzTotalMesACTUAL - mlLimiteInferiorImpuestos) * mlFactorExcedenteImpuestos) + mlCuotaFijaImpuestos)
                    .Item("IMP1").Total = mlImpuestoMarginalImpuestos - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    ' The credit is the credit row's fixed fee less the credit already given this
                    ' month.
                    mlSubsidioAplicadoTotalCredito = mTABLACREDITOS.CuotaFija
                    .Item("CRED").Total = mlSubsidioAplicadoTotalCredito - mANUALES.Item("CRED").AcumuladoMensual
                End If

                mSalarioNetoIntegrado = .Item("IMP1").Total - .Item("CRED").Total

                ' A positive net goes to 51 as tax. A net of zero or less goes to 51A, prorated to
                ' the days over 30 and keeping its sign: −300 with 15 days gives −150.
                If mSalarioNetoIntegrado > 0 Then
                    .Item("51").Total = mSalarioNetoIntegrado
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    mSalarioNetoIntegrado = (mSalarioNetoIntegrado / 30) * mlDiasTrabajosMes
                    .Item("51A").Total = mSalarioNetoIntegrado
                End If
                ' Captures of 51 and 51A override the computed pair. 51A is applied last, so it
                ' wins when both are captured.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#Region "VALES_DESPENSA_"
    ''' <summary>
    ''' Concept 53 takes a captured Cap1; otherwise it mirrors voucher perception 45, with a
    ''' negative value replaced by zero. p_45 must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
#End Region
#Region "DEVOLUCION_FONDO_AHORRO_TRABAJADOR_"
    ''' <summary>
    ''' Returns the savings fund. A capture gives the amount. Otherwise it is both balances, 54 and
    ''' 54A, plus twice this period's 42, less what 54B already paid this year. Balances of 5,000
    ''' each, 42 of 200 and 1,000 paid give 9,400. Without a 54 balance the total is unchanged; a
    ''' missing 54A counts as zero.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim tmpAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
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
                    If Not mSALDOS("54") Is Nothing Then
                        Dim mlSaldo54A As Double = 0
                        If Not mSALDOS("54A") Is Nothing Then mlSaldo54A = mSALDOS("54A").Saldo
                        .Total = mSALDOS("54").Saldo + mlSaldo54A + (mCONCEPTOS.Item("42").Total * 2) - tmpAcumuladoAnual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region
#Region "CUOTA_SINDICAL_"
    ''' <summary>
    ''' Resets concept 58 to zero. It is then set from a capture or, when DVIG is non-zero, by a
    ''' rule chosen by category, company key and branch key.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mSalarioMinimo As Double
            mSalarioMinimo = gPARAMS02.SalarioMinimoZona
            mCONCEPTOS.Item("58").Total = 0
            If mCONCEPTOS.Item("58").Capturado = True Then
                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
            Else
                If mCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or. The fixed amount applies to category S with a
                    ' non-zero configured amount in companies outside the listed keys, or to any
                    ' worker of company 005 outside branch 005.
                    If (mlTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And mlTRABAJADOR.ClaveCompania.Trim <> "001" And mlTRABAJADOR.ClaveCompania.Trim <> "002" And mlTRABAJADOR.ClaveCompania.Trim <> "003" And mlTRABAJADOR.ClaveCompania.Trim <> "004" And mlTRABAJADOR.ClaveCompania.Trim <> "006" And mlTRABAJADOR.ClaveCompania.Trim <> "012" And mlTRABAJADOR.ClaveCompania.Trim <> "009") _
                        Or (mlTRABAJADOR.ClaveCompania.Trim = "005" And mlTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mlTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mlTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 pays 3% of the daily wage per payroll day: 400 × 0.03 ×
                            ' 15 = 180.
                            mCONCEPTOS.Item("58").Total = (mlTRABAJADOR.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If mlTRABAJADOR.ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                            ' Company 009 with payroll days pays twice the configured amount, less
                            ' the month's accumulated 58A.
                            mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mlANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "SEGURO_VIDA_CROC_"
    ''' <summary>
    ''' Applies to companies 009 and 012, category S and at least one payroll day. A captured Cap1
    ''' is used, or else the month is topped up to 69: 40 already accumulated gives 29. At 69 or
    ''' more the total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mlANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            mlCONCEPTOS = mCONCEPTOS
            mlANUALES = mANUALES
            If mlTRABAJADOR.ClaveCompania.Trim = "009" Or mlTRABAJADOR.ClaveCompania.Trim = "012" Then
                If mlTRABAJADOR.CategoriaFactor.Trim = "S" And mlCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOS.Item("58A").Capturado = True Then
                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                    ElseIf mlANUALES.Item("58A").AcumuladoMensual < 69 Then
                        mCONCEPTOS.Item("58A").Total = 69 - mlANUALES.Item("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "OTROS_DESCUENTOS_SINDICAL_"
    ''' <summary>
    ''' Follows the 58A rule with a monthly target of 5, so 2 already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mlANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            mlCONCEPTOS = mCONCEPTOS
            mlANUALES = mANUALES
            If mlTRABAJADOR.ClaveCompania.Trim = "009" Or mlTRABAJADOR.ClaveCompania.Trim = "012" Then
                If mlTRABAJADOR.CategoriaFactor.Trim = "S" And mlCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOS.Item("58B").Capturado = True Then
                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                    ElseIf mlANUALES.Item("58B").AcumuladoMensual < 5 Then
                        mCONCEPTOS.Item("58B").Total = 5 - mlANUALES.Item("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "SEGURO_VIVIENDA_"
    ''' <summary>
    ''' Concept 66 applies only when concept 56 has a total; otherwise it is zeroed. A capture uses
    ''' Cap1, Cap2 or Cap3, and falls back to Cap1 when all three are zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mlANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            If mlCONCEPTOS.Item("56").Total <> 0 Then
                If mlCONCEPTOS.Item("66").Capturado = True Then
                    If mlCONCEPTOS.Item("66").Cap1 <> 0 Then
                        mlCONCEPTOS.Item("66").Total = mlCONCEPTOS.Item("66").Cap1
                    ElseIf mlCONCEPTOS.Item("66").Cap2 <> 0 Then
                        mlCONCEPTOS.Item("66").Total = mlCONCEPTOS.Item("66").Cap2
                    ElseIf mlCONCEPTOS.Item("66").Cap3 <> 0 Then
                        mlCONCEPTOS.Item("66").Total = mlCONCEPTOS.Item("66").Cap3
                    Else
                        mlCONCEPTOS.Item("66").Total = mlCONCEPTOS.Item("66").Cap1
                    End If
                Else
                    ' Without a capture, it tops up to the PolizaSeguroInfonavit parameter within
                    ' the two-month period. A policy of 30 with 12 accumulated gives 18; at or
                    ' above the policy it is zero.
                    If mlANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mlCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mlANUALES.Item("66").AcumuladoBimestral
                    Else
                        mlCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                mlCONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "SOBREGIRO_"
    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; otherwise it is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlPERIODO As CLS_PERIODO
            Dim mlTRABAJADOR As CLS_TRABAJADORc
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mlPERIODO = mPERIODO
            mlTRABAJADOR = mTRABAJADOR
            mlCONCEPTOS = mCONCEPTOS

            With mlCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DIAS_INCAPACIDAD_"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlNoINCAP As Integer = 0
            Dim mlFechaInicialINCAP As Date
            Dim mlFechaCorteINCAP As Date
            Dim dtINCAP As DataTable
            Dim drINCAP() As DataRow
            Dim vNumINCAP As Integer = 0
            Dim Dia As Integer = 0
            If mlCONCEPTOS.Item("DINCAP").Capturado = True Then
                mlCONCEPTOS.Item("DINCAP").Total = mlCONCEPTOS.Item("DINCAP").Cap1
            Else

                ' Parameter A selects the period's cut dates; any other value selects the period's
                ' own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'EL ULTIMO DIA ANTERIOR A LA FECHA INICIAL
                    mlFechaInicialINCAP = mlPERIODO.FechaCorteInicial
                    mlFechaCorteINCAP = mlPERIODO.FechaCorteFinal
                Else
                    mlFechaInicialINCAP = mlPERIODO.FechaInicial
                    mlFechaCorteINCAP = mlPERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts from that
                ' date. With a window from the 1st to the 15th and a movement on the 8th, counting
                ' starts on the 8th.
                If mlTRABAJADOR.FechaUltimoMov >= mlFechaInicialINCAP And mlTRABAJADOR.FechaUltimoMov <= mlFechaCorteINCAP Then mlFechaInicialINCAP = mlTRABAJADOR.FechaUltimoMov
                dtINCAP = mlTRABAJADOR.GetAusentismos()
                If Not dtINCAP Is Nothing Then
                    ' Uses the same MM/dd/yyyy literal format as the other DataTable.Select
                    ' filters in this class.
                    Dim wINCAP As String = "(fecha_ausentismo>=#" & Format(mlFechaInicialINCAP, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mlFechaCorteINCAP, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    drINCAP = dtINCAP.Select(wINCAP)
                    vNumINCAP = drINCAP.Length
                End If
                mlCONCEPTOS.Item("DINCAP").Total = vNumINCAP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

#End Region
#Region "DIAS_FALTA_"
    ''' <summary>
    ''' A capture gives DIASF from Cap1. Otherwise, when PagoVigencia is NO, rows of the shared
    ''' gdtFALTAS table whose cve146 matches the worker key are counted. With any other PagoVigencia
    ''' value and no capture, the entry is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO

            Dim mlNoFaltas As Integer = 0
            Dim mlFechaInicialFALTA As Date
            Dim mlFechaCorteFALTA As Date
            Dim drFALTAS() As DataRow

            If mlCONCEPTOS.Item("DIASF").Capturado = True Then
                mlCONCEPTOS.Item("DIASF").Total = mlCONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then 'EL ULTIMO DIA ANTERIOR A LA FECHA INICIAL
                        mlFechaInicialFALTA = mlPERIODO.FechaCorteInicial
                        mlFechaCorteFALTA = mlPERIODO.FechaCorteFinal
                    Else
                        mlFechaInicialFALTA = mlPERIODO.FechaInicial
                        mlFechaCorteFALTA = mlPERIODO.FechaFinal
                    End If
                    If mlTRABAJADOR.FechaUltimoMov >= mlFechaInicialFALTA And mlTRABAJADOR.FechaUltimoMov <= mlFechaCorteFALTA Then mlFechaInicialFALTA = mlTRABAJADOR.FechaUltimoMov
                    Dim wFALTA As String = "(cve146='" & mlTRABAJADOR.Clave.Trim & "')"
                    ' gdtFALTAS must be loaded before this runs; the count is the number of
                    ' matching rows.
                    drFALTAS = gdtFALTAS.Select(wFALTA)
                    mlNoFaltas = drFALTAS.Length
                    ' Payroll type 1 counts at most 6, so 8 matching rows give 6.
                    If mlTRABAJADOR.ClaveTipoNomina.Trim = "1" And mlNoFaltas > 6 Then
                        mlNoFaltas = 6
                    End If

                    mlCONCEPTOS.Item("DIASF").Cap1 = mlNoFaltas
                    mlCONCEPTOS.Item("DIASF").Total = mlNoFaltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "DIAS_VIGENTES_"
    ''' <summary>
    ''' A non-zero Cap1 or a capture sets DVIG directly. Otherwise DVIG is the worker's worked days
    ''' less vacation days DVAC, never below zero, so DVAC must be set first.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mlDiasCortePeriodo As Integer = 0
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            mlCONCEPTOS = mCONCEPTOS
            If mlCONCEPTOS.Item("DVIG").Cap1 <> 0 Or mlCONCEPTOS.Item("DVIG").Capturado = True Then
                mlCONCEPTOS.Item("DVIG").Total = mlCONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    ' With PagoConfianza on, a month-end period of 15 or more days caps worked
                    ' days at 15 for a worker whose type is not SA. 16 worked and 3 vacation days
                    ' give 12.
                    If mlTRABAJADOR.TipoTrabajador.Trim <> "SA" And mlPERIODO.IsMesFin = True Then
                        If mlPERIODO.Dias >= 15 And mlTRABAJADOR.DiasTrabajados > 15 Then
                            mlCONCEPTOS.Item("DVIG").Total = (15) - mlCONCEPTOS.Item("DVAC").Total
                        Else
                            mlCONCEPTOS.Item("DVIG").Total = mlTRABAJADOR.DiasTrabajados - mlCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        mlCONCEPTOS.Item("DVIG").Total = mlTRABAJADOR.DiasTrabajados - mlCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    mlCONCEPTOS.Item("DVIG").Total = mlTRABAJADOR.DiasTrabajados - mlCONCEPTOS.Item("DVAC").Total
                End If
            End If
            If mlCONCEPTOS.Item("DVIG").Total < 0 Then
                mlCONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_AUSENTISMOS "
    ''' <summary>
    ''' Counts DAUS as rows of types F, I, O, P, R, S and PE within the period's cut dates, each one
    ''' a day. The count is then subtracted from DVIG, floored at zero. DVIG must already hold its
    ''' value, and a second call in one calculation would subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mlTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mlCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mlPERIODO As CLS_PERIODO = mPERIODO
            Dim mlMes As Integer = CInt(mlPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim mlAnio As Integer = CInt(mlPERIODO.FechaCorteFinal.Year.ToString)
            Dim mlFullDateInicio As Date
            Dim mlFullDateFin As Date
            If mlMes <= 0 Then
                mlMes = 12
                mlAnio -= 1
            End If
            mlFullDateInicio = CDate("23/" & mlMes & "/" & mlAnio)
            mlFullDateFin = CDate("22/" & mlPERIODO.FechaCorteFinal.Month.ToString & "/" & mlPERIODO.FechaCorteFinal.Year.ToString)
            Dim ALMACEN As DataTable
            ' An Integer initialised with Nothing is 0, so with no absence table DAUS is zero.
            Dim vNumAUS As Integer = Nothing
            ALMACEN = mlTRABAJADOR.GetAusentismos()
            If Not ALMACEN Is Nothing Then
                Dim vAUS As String = "(fecha_ausentismo>=#" & Format(mlPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mlPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Dim drAUS() As DataRow = ALMACEN.Select(vAUS)
                vNumAUS = drAUS.Length
            End If
            mlCONCEPTOS.Item("DAUS").Total = 0
            mlCONCEPTOS.Item("DAUS").Total = vNumAUS
            mlCONCEPTOS.Item("DVIG").Total -= mlCONCEPTOS.Item("DAUS").Total
            If mlCONCEPTOS.Item("DVIG").Total < 0 Then
                mlCONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#End Region
#Region "TOTA_NOMINA_EN_EFECTIVO_"

    ''' <summary>
    ''' Net pay TOTA is PERC − DEDU rounded to a whole amount. The difference goes to REDO and is
    ''' added to DEDU, so PERC − DEDU still equals the rounded TOTA. 1,234.56 gives TOTA 1,235 and
    ''' REDO −0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round here rounds halves to even: 1,234.50 becomes 1,234, and 1,235.50
                ' becomes 1,236.
                Dim mlCzTotalEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mlCzREDONDEO As Double = .Item("TOTA").Total - mlCzTotalEntero
                mlCzREDONDEO = Math.Round(mlCzREDONDEO, 2)
                .Item("REDO").Total = mlCzREDONDEO
                .Item("TOTA").Total = mlCzTotalEntero
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "EXENTOS_INDEMNIZACION"

    ''' <summary>
    ''' Splits the combined severance of 32, 32A and 33 into exempt and taxable parts under one
    ''' ceiling: 90 days of SalarioMinimoDf per whole year of seniority. The ceiling is filled in
    ''' the order 32, 32A, 33, overwriting each concept's Exento, Gravado and EX entry. It must run
    ''' after all three are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mlAntiguedadENTEROS As Integer = 0
            ' Math.Round into an Integer rounds halves to even: 4.5 becomes 4, 5.5 becomes 6, and
            ' 4.6 becomes 5.
            mlAntiguedadENTEROS = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim mlSalarioMinimoMas90 As Double = 0
            Dim mlSalarioMinimoDia As Double = gPARAMS02.SalarioMinimoDf
            '90 - UNO PRO AÑO TOPE
            mlSalarioMinimoMas90 = (mlSalarioMinimoDia * 90) * mlAntiguedadENTEROS
            Dim mlFULLDINDEMNIZACION As Double = 0
            Dim mlFULL32 As Double = 0
            Dim mlFULL32A As Double = 0
            Dim mlFULL33 As Double = 0

            Dim mlEX32 As Double = 0
            Dim mlEX32A As Double = 0
            Dim mlEX33 As Double = 0


            mlFULLDINDEMNIZACION = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            mlFULL32 = mCONCEPTOS.Item("32").Total
            mlFULL32A = mCONCEPTOS.Item("32A").Total
            mlFULL33 = mCONCEPTOS.Item("33").Total
            'Casos en que no Hay exento
            mlEX32 = 0
            mlEX32A = 0
            mlEX33 = 0


            ' With a minimum of 250 and 5 years, the ceiling is 112,500. Amounts of 100,000,
            ' 20,000 and 15,000 total 135,000, which is over it: 32 keeps 100,000 exempt, 32A gets
            ' the remaining 12,500, and 33 gets nothing. Zero years give a ceiling of zero and no
            ' exemption.
            If mlFULLDINDEMNIZACION > 0 Then
                'PRIMER PASO
                If mlFULLDINDEMNIZACION <= mlSalarioMinimoMas90 Then ' TODO EXENTO
                    mlEX32 = mlFULL32
                    mlEX32A = mlFULL32A
                    mlEX33 = mlFULL33
                    'SEGUNDO PASO
                    'No toca a los 20 podemos seguir repartiendo
                ElseIf mlFULL32 >= mlSalarioMinimoMas90 Then
                    ' When 32 alone reaches the ceiling, it takes all of it, and 32A and 33 stay
                    ' at zero.
                    mlEX32 = mlSalarioMinimoMas90
                Else
                    mlEX32 = mlFULL32
                    If mlFULL32A >= mlSalarioMinimoMas90 - mlEX32 Then
                        mlEX32A = mlSalarioMinimoMas90 - mlEX32
                    Else
                        mlEX32A = mlFULL32A
                        If mlFULL33 >= mlSalarioMinimoMas90 - mlEX32 - mlEX32A Then
                            mlEX33 = mlSalarioMinimoMas90 - mlEX32 - mlEX32A
                        Else
                            mlEX33 = mlFULL33
                        End If
                    End If
                End If
            Else
                mlEX32 = 0
                mlEX32A = 0
                mlEX33 = 0
            End If
            mCONCEPTOS.Item("EX32").Total = mlEX32
            mCONCEPTOS.Item("EX32A").Total = mlEX32A
            mCONCEPTOS.Item("EX33").Total = mlEX33
            mCONCEPTOS.Item("32").Exento = mlEX32
            mCONCEPTOS.Item("32A").Exento = mlEX32A
            mCONCEPTOS.Item("33").Exento = mlEX33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Formulas que intervienen en el pago FINIQUITO"


    ''' <summary>
    ''' Runs the whole settlement for one worker, in a fixed order, on the shared concept
    ''' collection. Day counts come first because perceptions read them. Perceptions then fill
    ''' totals and PGR buckets, with severance exemption after its pricing. The PERC, EXEN and PGR1
    ''' totals precede balances, deductions and tax; provisions precede the final totals.
    ''' LiqPrestamos is passed only to the balances-and-deductions step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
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
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The seventh-day count runs only for weekly periods whose payroll type is not 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Perceptions start here; the routines read the day counts set above.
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
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20A must precede 21 because it may mark 21 captured with the vacation days.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs after 32, 32A and 33 are priced, since it divides their combined total.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 45 must precede the deduction 53, which mirrors 45's total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Called without Me, with the same settlement flag "F" passed to p_42 and to the
                ' deductions step.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


                ' PERC, EXEN and PGR1 are totalled before tax, which reads PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'En esta funcion no Calcula Incapacidades y no Calcula la linea de la tabla de Impuestos 
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Parameter values 1 and 3 use this class's monthly subsidy method, and 2 uses the
                ' projection method. Any other value computes no tax here.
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
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The housing credit, like its insurance below, runs only when DVIG is positive.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                ' PERC is recomputed after the deductions and provisions, then DEDU, before the
                ' payment total.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
