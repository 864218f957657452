''' <summary>
''' Computes an employee's termination settlement on top of the payroll routines inherited from
''' CLS_DRATEREL_514: methods prefixed p_ build earnings, d_ deductions, and c_ day counters or
''' totals. The methods read and write entries of one CLS_COLLECTION_CONCEPTOS keyed by concept
''' code. They set Total and, where tax applies, the Exento/Gravado split, a matching EX-prefixed
''' exempt entry, and additions to PGR1, the running sum of taxable amounts. In most methods a
''' concept flagged Capturado takes its Cap1–Cap3 values instead of the computed rule.
''' ProcesarCalculoFiniquito calls everything in a fixed order because later steps read totals set
''' by earlier ones, and every method catches its own errors in a message box so the run continues.
''' </summary>
Public Class CLS_DRATEREL_514_fin
    Inherits CLS_DRATEREL_514

    Private OPERACION As String

    ''' <summary>
    ''' Prices concepts 10 and 11 per unit of Cap1 from the daily wage divided by 8, and 17 and 18
    ''' at twice the daily wage per unit, then splits each into exempt and taxable parts. The exempt
    ''' parts of 10, 17 and 18 share one ceiling: 17 is checked against what 10 already used, and 18
    ''' against 10 plus 17. Taxable remainders, and all of 11, are added to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '10-HORAS EXTRAS, 11 HORAS EXTRAS DOMINICALES
            '********************************************

            With mCONCEPTOS
                Dim mPeriodoDias As Integer
                Dim T As CLS_TRABAJADORc
                Dim P As CLS_PERIODO

                T = mTRABAJADOR
                P = mPERIODO
                ' Clearing these first means that a concept which is not captured, or whose inputs
                ' match neither pricing rule, ends with a zero total rather than a stale one.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim mFactorHrE As Integer

                ' The multiplier on the exempt ceiling comes from concept 10's Cap1 alone and is
                ' reused for 17 and 18. A Cap1 below 9 gives 1, and 9 or more doubles the ceiling.
                mFactorHrE = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Not binds looser than =, so this reads as Cap1 non-zero and Cap2 zero. The
                    ' price is the daily wage / 8 × 2 per unit of Cap1: a wage of 400 and Cap1 4
                    ' give 400/8 × 2 × 4 = 400. If both inputs are non-zero, neither rule applies
                    ' and the total stays 0.
                    If Not .Item("10").Cap1 = 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (T.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If
                    ' With Cap1 zero, Cap2 is taken as a ready-made amount instead of a unit
                    ' count.
                    If .Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim mSalarioMinimo As Double
                    Dim mSalarioMinimoLibre As Double
                    ' The exempt base is the UMA daily value when the concept is flagged
                    ' Exento_UMA, otherwise the SalarioMinimoDf parameter.
                    mSalarioMinimo = IIf(CType(.Item("10"), CLS_CONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling is five bases times the multiplier. Example: a base of 250 gives
                    ' 1,250, or 2,500 when concept 10's Cap1 is 9 or more.
                    mSalarioMinimoLibre = mSalarioMinimo * 5 * mFactorHrE
                    ' This comparison uses SalarioMinimoDf even when the ceiling is based on UMA.
                    ' A worker earning no more than it has the whole amount exempt, and nothing is
                    ' added to PGR1.
                    If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt as long as that half fits the
                        ' ceiling, and the other half is taxable. Example: a total of 400 and a
                        ' ceiling of 1,250 give 200 exempt and 200 added to PGR1.
                        If .Item("10").Total / 2 <= mSalarioMinimoLibre Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the ceiling, the exempt part is the ceiling itself
                            ' and everything above it is taxable. Example: a total of 3,000 and a
                            ' ceiling of 1,250 give 1,250 exempt and 1,750 added to PGR1.
                            .Item("EX10").Total = mSalarioMinimoLibre
                            .Item("PGR1").Total += .Item("10").Total - mSalarioMinimoLibre
                            .Item("10").Exento = mSalarioMinimoLibre
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Concept 11 has no exempt part. Example: a wage of 400 and Cap1 2 give 400/8
                    ' × 3 × 2 = 300, all of it added to PGR1.
                    .Item("11").Total = (T.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If Not .Item("17").Cap1 = 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 uses the same one-of-two input rule as concept 10, but prices
                        ' each unit of Cap1 at twice the daily wage.
                        .Item("17").Total = (T.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mSalarioMinimo As Double
                    Dim mSalarioMinimoLibre As Double
                    mSalarioMinimo = IIf(CType(.Item("17"), CLS_CONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mSalarioMinimoLibre = mSalarioMinimo * 5 * mFactorHrE
                    If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared, so half of 17 plus what EX10 already exempted
                        ' must fit. Example: a ceiling of 1,250, EX10 of 200 and a 17 total of
                        ' 1,600 give 800 + 200 = 1,000, which fits, so 800 is exempt.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mSalarioMinimoLibre Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' When it does not fit, 17 gets only what EX10 left of the ceiling,
                            ' and the rest of its total is taxable. Example: a ceiling of 1,250,
                            ' EX10 of 1,000 and a total of 1,600 give EX17 of 250 and 1,350 added
                            ' to PGR1.
                            .Item("EX17").Total = mSalarioMinimoLibre - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mSalarioMinimoLibre - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                '18-HRS_EXTRAS_DOBLE, 18 HORAS EXTRAS DOMINICALES
                If .Item("18").Capturado Then
                    If Not .Item("18").Cap1 = 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 follows the same pricing and input rule as 17.
                        .Item("18").Total = (T.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mSalarioMinimo As Double
                    Dim mSalarioMinimoLibre As Double
                    mSalarioMinimo = IIf(CType(.Item("18"), CLS_CONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mSalarioMinimoLibre = mSalarioMinimo * 5 * mFactorHrE
                    If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Here the shared ceiling must hold half of 18 plus both EX10 and EX17, so
                        ' 18 receives whatever exemption 10 and 17 left over.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mSalarioMinimoLibre Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Example: a ceiling of 2,500, EX10 of 1,000, EX17 of 900 and an 18
                            ' total of 2,000 give 1,000 + 1,900 above 2,500. EX18 is therefore
                            ' 600, and 1,400 is added to PGR1.
                            .Item("EX18").Total = mSalarioMinimoLibre - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mSalarioMinimoLibre - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
            '********************************************
        Catch ex As Exception
            ' Errors are only displayed and the function returns normally, so
            ' ProcesarCalculoFiniquito goes on with whatever values were set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR PRIMA DOMINICAL "19"
    '****************************************************************************************************
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 19 is paid as units × daily wage × the PrimaDominical parameter, with one daily
        ' base (UMA or SalarioMinimoDf) exempt per unit and the excess added to PGR1. Cap2 takes
        ' precedence and skips every exclusion check, while Cap1 runs the checks first.
        Try
            Dim P As CLS_PERIODO
            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS

            P = mPERIODO
            T = mTRABAJADOR
            C = mCONCEPTOS
            ' The block runs when either input is non-zero or the concept is flagged. A flag with
            ' both inputs zero computes nothing and leaves 19 as it was.
            If C.Item("19").Cap1 <> 0 Or C.Item("19").Cap2 <> 0 Or C.Item("19").Capturado = True Then
                If C.Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, a daily wage of 500 and PrimaDominical 0.25 give a total of
                    ' 250. With a base of 250 the exempt limit is 500, so all 250 is exempt.
                    C.Item("19").Total = C.Item("19").Cap2 * T.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mSalarioMinimoLibre As Double
                    mSalarioMinimoLibre = IIf(CType(C.Item("19"), CLS_CONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt limit scales with the units, one base per unit. Example: Cap2 2,
                    ' a total of 700 and a base of 250 give 500 exempt and 200 added to PGR1.
                    If C.Item("19").Total > mSalarioMinimoLibre * C.Item("19").Cap2 Then
                        C.Item("EX19").Total = mSalarioMinimoLibre * C.Item("19").Cap2
                        C.Item("PGR1").Total += (C.Item("19").Total - (mSalarioMinimoLibre * C.Item("19").Cap2))
                        C.Item("19").Exento = mSalarioMinimoLibre * C.Item("19").Cap2
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento
                    Else
                        C.Item("EX19").Total = C.Item("19").Total
                        C.Item("19").Exento = C.Item("19").Total
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento
                    End If
                ElseIf C.Item("19").Cap1 <> 0 Then
                    ' A key counts as listed only as a whole entry of the parameter string.
                    If T.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & T.TipoTrabajador.Trim & ",") Then
                        ' Any exclusion clears the flag and leaves the function without touching
                        ' Total, EX19, Exento or Gravado.
                        C.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' The same whole-entry test is repeated for the department key and then the
                    ' position key, each against its own parameter list.
                    If T.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & T.ClaveDepartamento.Trim & ",") Then
                        C.Item("19").Capturado = False
                        Exit Function
                    End If
                    If T.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & T.ClavePuesto.Trim & ",") Then
                        C.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker with DOMINGO as either rest day gets nothing through Cap1. Both
                    ' rest-day values are trimmed before the comparison.
                    If T.Descanso1.Trim = "DOMINGO" Or T.Descanso2.Trim = "DOMINGO" Then
                        C.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' This uses the same pricing and per-unit exemption as the Cap2 branch, with
                    ' Cap1 as the unit count.
                    C.Item("19").Total = C.Item("19").Cap1 * T.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mSalarioMinimoLibre As Double
                    mSalarioMinimoLibre = IIf(CType(C.Item("19"), CLS_CONCEPTO).Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If C.Item("19").Total > mSalarioMinimoLibre * C.Item("19").Cap1 Then
                        C.Item("EX19").Total = mSalarioMinimoLibre * C.Item("19").Cap1
                        C.Item("PGR1").Total += (C.Item("19").Total - (mSalarioMinimoLibre * C.Item("19").Cap1))
                        C.Item("19").Exento = mSalarioMinimoLibre * C.Item("19").Cap1
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento
                    Else
                        C.Item("EX19").Total = C.Item("19").Total
                        C.Item("19").Exento = C.Item("19").Total
                        C.Item("19").Gravado = C.Item("19").Total - C.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 20A with the vacation pay owed at termination and passes its day count on to
    ''' DVAC and concept 21. A captured 20A is priced directly. Otherwise the days accrue from the
    ''' last anniversary up to FechaBaja, or, for settlement key F09, come from the VACACIONES_DIF
    ''' column that FactoresDiferentes returns for the worker's years of service.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim T As CLS_TRABAJADORc

            T = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    ' Cap1 is priced as days of daily wage, otherwise Cap2 is the amount. Either
                    ' way the amount is wholly taxable and added to PGR1.
                    If Not .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * T.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Key F09 uses a factor table instead of day accrual, and any other key,
                    ' including a blank one, accrues days. Both branches clear concept 21's Cap1
                    ' and flag so the seeding at the end can refill them.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim mAcumuladoAnual As Double
                        mAcumuladoAnual = 0
                        Dim mAniversario As Date
                        Dim mDiasProporcion As Integer
                        Dim mFactorProporcion As Double
                        Dim mFactorAcumulado As Double
                        Dim mDiasVacacionesProp As Double
                        Dim mPrimaVacacional As Double


                        ' The anniversary comes from fnUltimoAniversario applied to the hire date.
                        ' If the termination date falls before it, the span starts one year
                        ' earlier.
                        mAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mAniversario Then
                            mAniversario = DateAdd(DateInterval.Year, -1, mAniversario)
                        End If
                        ' The day count includes both ends, so an anniversary and a termination on
                        ' the same day give 1.
                        mDiasProporcion = DateDiff(DateInterval.Day, mAniversario, mFINIQUITO.FechaBaja) + 1

                        ' Entitlement accrues per calendar day. Example: PrestacionVacaciones 12
                        ' and 146 days give 12/365 × 146 = 4.8 days, which is 2,400 at a daily
                        ' wage of 500.
                        mFactorProporcion = mTRABAJADOR.PrestacionVacaciones / 365
                        mFactorAcumulado = mAcumuladoAnual
                        mFactorAcumulado += (mFactorProporcion * mDiasProporcion)
                        mDiasVacacionesProp = (mFactorAcumulado * mTRABAJADOR.SueldoDiario)

                        mPrimaVacacional = (mDiasVacacionesProp + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count, 4.8 in the example, because DVAC
                        ' and concept 21 are filled from it below.
                        mCONCEPTOS.Item("20A").Cap1 = mFactorAcumulado
                        mCONCEPTOS.Item("20A").Total = mDiasVacacionesProp
                        mCONCEPTOS.Item("PGR1").Total += mDiasVacacionesProp
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        ' In this branch mAniversario is an Integer year count, not a date.
                        Dim mAniversario As Integer
                        Dim mFactorAcumulado As Double

                        mAniversario = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' The quotient is a Double that is rounded to the nearest whole, with
                        ' halves going to even, when stored in the Integer. So 548 inclusive days
                        ' become 2 and 547 become 1, and the Truncate that follows leaves the
                        ' value as it is. Zero years is raised to 1.
                        mAniversario = mAniversario / 365
                        mAniversario = CType(Decimal.Truncate(mAniversario), Integer)
                        mAniversario = IIf(mAniversario <= 0, 1, mAniversario)
                        mFactorAcumulado = 0
                        Dim mTFACTORES As DataTable
                        ' The factor table is requested for the worker's company and that year
                        ' count. Only the first row's VACACIONES_DIF is used, and a DBNull or a
                        ' Nothing table leaves the day count at 0.
                        mTFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniversario)
                        If mTFACTORES IsNot Nothing Then
                            With mTFACTORES.Rows(0)
                                mFactorAcumulado = IIf(IsDBNull(!VACACIONES_DIF) = False, !VACACIONES_DIF, 0)
                            End With
                        End If

                        mCONCEPTOS.Item("20A").Cap1 = mFactorAcumulado
                        ' Here the total is the looked-up days times the daily wage, with nothing
                        ' exempt.
                        mCONCEPTOS.Item("20A").Total = mFactorAcumulado * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                    End If
                End If
                ' DVAC receives 20A's Cap1. In the captured case that is the captured day count,
                ' or 0 when the amount came from Cap2.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 is seeded with 20A's days and flagged, so p_21_PRIMA_VACACIONAL_FIN_
                ' later takes its captured path. The computed branches above clear its Cap1 and
                ' flag, so there the seeding depends only on Cap3 being 0. A hand-entered 21
                ' alongside a captured 20A is left alone.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance of concept 20B as days × daily wage, wholly taxable. The days come
    ''' from Cap1 when captured, else from the first gdtVACACIONESSALDOS row for the worker when
    ''' PagaVac is "SI". Every other case gives a balance of 0.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTVACSALDOS As DataRow()
                Dim mSaldoDiasVac As Integer
                Dim mPrestacionDiasVac As Integer
                Dim mDuracionDiasVac As Integer
                mSaldoDiasVac = 0
                mPrestacionDiasVac = 0
                mDuracionDiasVac = 0
                If .Item("20B").Capturado = True Then
                    ' The counts are Integers, so a captured Cap1 with decimals is rounded on
                    ' assignment, with halves going to even: 2.5 becomes 2.
                    mSaldoDiasVac = .Item("20B").Cap1
                Else
                    ' PagaVac must equal "SI" exactly. Any other value leaves all three counts at
                    ' 0.
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' The filter is built from the worker key in quotes. No matching row
                        ' leaves all three counts at 0.
                        mTVACSALDOS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If mTVACSALDOS.Length > 0 Then
                            mSaldoDiasVac = mTVACSALDOS(0).Item("SALDO")
                            mPrestacionDiasVac = mTVACSALDOS(0).Item("PRESTACION")
                            mDuracionDiasVac = mTVACSALDOS(0).Item("DURACION")

                            mCONCEPTOS.Item("20B").Cap1 = mSaldoDiasVac
                            mCONCEPTOS.Item("20B").Cap2 = mPrestacionDiasVac
                            mCONCEPTOS.Item("20B").Cap3 = mDuracionDiasVac
                        End If
                    End If
                End If
                ' Cap1–Cap3 are rewritten from the locals on every path. A captured entry
                ' therefore ends with Cap2 and Cap3 at 0 and Cap1 rounded to a whole number.
                mCONCEPTOS.Item("20B").Cap1 = mSaldoDiasVac
                mCONCEPTOS.Item("20B").Cap2 = mPrestacionDiasVac
                mCONCEPTOS.Item("20B").Cap3 = mDuracionDiasVac
                ' Gravado equals the full Total, and nothing is added to PGR1 in this method.
                mCONCEPTOS.Item("20B").Total = mSaldoDiasVac * mTRABAJADOR.SueldoDiario
                mCONCEPTOS.Item("20B").Exento = 0
                mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR PRIMA VACACIONAL "21"
    '****************************************************************************************************
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc

            T = mTRABAJADOR
            C = mCONCEPTOS
            ' The captured routine runs when 21 is flagged or has a Cap3. That includes the case
            ' where p_20A_VacacionesProporcion seeded it with the proportional vacation days;
            ' otherwise the proportional routine runs.
            If mCONCEPTOS.Item("21").Capturado = True Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(T, mPERIODO, C, mCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, mPERIODO, C, mCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 30 as a share of the yearly PrestacionAguinaldo days, or from captured
    ''' amounts. The uncaptured share runs from January 1 of the current year, or from the hire date
    ''' if later, to FechaBaja, less certain absences. For key F09 it comes from the AGUINALDO_DIF
    ''' factor. The exempt part is then limited to 30 daily bases minus what EX30 has already
    ''' accumulated in the year.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc
            Dim P As CLS_PERIODO
            Dim mAniversario As Date
            Dim mDiasCobrados As Integer
            Dim mDiasISPT As Integer
            Dim mDiasAguinaldo As Integer
            Dim mFactorProporcion As Double
            Dim mCantidadAguinaldo As Double
            Dim mCantidadExenta As Double


            C = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO

            If C.Item("30").Capturado = True Then
                ' Unlike 20A, a captured Cap1 here is an amount, not a day count. Cap2 is the
                ' fallback and 0 the default.
                If Not C.Item("30").Cap1 = 0 Then
                    C.Item("30").Total = C.Item("30").Cap1
                ElseIf Not C.Item("30").Cap2 = 0 Then
                    C.Item("30").Total = C.Item("30").Cap2
                Else
                    C.Item("30").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year is taken from the system clock, Date.Now, not from the period or
                    ' the termination date.
                    mAniversario = CDate("01/01/" & Date.Now.Year.ToString)

                    If mFINIQUITO.FechaIngreso >= mAniversario Then
                        mAniversario = mFINIQUITO.FechaIngreso
                    End If

                    Dim mTAUS As DataTable
                    Dim mRAUS As DataRow()
                    Dim mINFO As String

                    ' Absences of types F, P, X and S between the start and FechaBaja each remove
                    ' one paid day. Without an absence table the count stays 0.
                    mTAUS = T.GetAusentismos()
                    If mTAUS IsNot Nothing Then
                        ' The # delimiters make DataTable.Select read the dates in month/day/year
                        ' order, which is why the fixed MM/dd/yyyy format is used.
                        mINFO = "(fecha_ausentismo>=#" & Format(mAniversario, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mRAUS = mTAUS.Select(mINFO)
                        mDiasISPT = mRAUS.Length
                    End If

                    ' Example: a 100-day inclusive span with two counted absences leaves 98 days.
                    ' With PrestacionAguinaldo 15 that is 15/365 × 98 ≈ 4.03 days, or ≈ 2,013.70
                    ' at a wage of 500.
                    mDiasCobrados = DateDiff(DateInterval.Day, mAniversario, mFINIQUITO.FechaBaja) + 1
                    mDiasCobrados = mDiasCobrados - mDiasISPT
                    mFactorProporcion = mTRABAJADOR.PrestacionAguinaldo / 365
                    mDiasAguinaldo = CType(mDiasCobrados, Integer)
                    mCantidadAguinaldo = mFactorProporcion * mDiasAguinaldo * mTRABAJADOR.SueldoDiario

                    ' Cap1 keeps the fractional day share, ≈ 4.03 in the example.
                    mCONCEPTOS.Item("30").Cap1 = (mFactorProporcion * mDiasAguinaldo)
                    mCONCEPTOS.Item("30").Total = mCantidadAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim mAniosAntiguedad As Integer

                    ' The year count is derived as in p_20A_VacacionesProporcion: the inclusive
                    ' days divided by 365 are rounded when stored in the Integer, and 0 becomes 1.
                    mAniosAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mAniosAntiguedad = mAniosAntiguedad / 365
                    mAniosAntiguedad = CType(Decimal.Truncate(mAniosAntiguedad), Integer)
                    mAniosAntiguedad = IIf(mAniosAntiguedad <= 0, 1, mAniosAntiguedad)
                    mDiasAguinaldo = 0
                    Dim mTFACTORES As DataTable
                    mTFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniosAntiguedad)
                    If mTFACTORES IsNot Nothing Then
                        With mTFACTORES.Rows(0)
                            ' AGUINALDO_DIF goes into an Integer, so a fractional factor is
                            ' rounded to whole days. DBNull or no table gives 0 days and a total
                            ' of 0.
                            mDiasAguinaldo = IIf(IsDBNull(!AGUINALDO_DIF) = False, !AGUINALDO_DIF, 0)
                        End With
                    End If

                    mCONCEPTOS.Item("30").Cap1 = mDiasAguinaldo
                    mCONCEPTOS.Item("30").Total = mDiasAguinaldo * mTRABAJADOR.SueldoDiario
                End If
            End If
            ' The yearly limit is 30 daily bases (UMA when Exento_UMA is set, else
            ' SalarioMinimoDf), less the EX30 already accumulated in the year, floored at 0.
            ' Example: a base of 100 gives 3,000, and with 2,500 already exempt, 500 remains.
            mCantidadExenta = IIf(C.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mCantidadExenta = mCantidadExenta - mANUALES.Item("EX30").AcumuladoAnual
            mCantidadExenta = IIf(mCantidadExenta < 0, 0, mCantidadExenta)
            ' With 500 remaining and a total of 2,013.70, 500 is exempt and 1,513.70 is taxable,
            ' while a total under the remainder is wholly exempt. A total exactly equal to the
            ' remainder matches no branch, so EX30, Exento and Gravado keep their earlier values.
            If C.Item("30").Total > mCantidadExenta And mCantidadExenta > 0 Then
                C.Item("EX30").Total = mCantidadExenta
                C.Item("30").Exento = mCantidadExenta
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento
            ElseIf C.Item("30").Total < mCantidadExenta And mCantidadExenta > 0 Then
                C.Item("EX30").Total = C.Item("30").Total
                C.Item("30").Exento = C.Item("30").Total
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento
            ElseIf mCantidadExenta = 0 Then
                ' An exhausted limit still records 0.01 as exempt and leaves the rest taxable.
                C.Item("EX30").Total = 0.01
                C.Item("30").Exento = 0.01
                C.Item("30").Gravado = C.Item("30").Total - C.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32 in days (Cap1) and amount (Total). Captured, it uses Cap1 days first, then
    ''' Cap2, then Cap3 as amounts. Uncaptured, it takes the first non-zero of the settlement's
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias. No exempt split
    ''' is made here; c_EXENTOS_INDEMNIZACION_ runs later.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            '32-INDEMNIZACION 
            '************************************
            With mCONCEPTOS.Item("32")
                ' The F05 test sits inside this condition, so a captured 32 under key F05 still
                ' goes to the Cap3-based branch below.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If all four settlement values are 0, the entry keeps its previous Cap1 and
                    ' Total.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is converted back to days for Cap1. Example: 15,000
                            ' at a daily wage of 500 gives Cap1 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months give Cap1 90, and at
                            ' 500 a day a total of 45,000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05 the daily rate is Cap3 of this same concept rather than the
                        ' worker's wage. The same four sources are tried in the same order.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from a year count and the worker's Antiguedad, all of it taxable. A
    ''' captured entry supplies the years in Cap1 and the amount in Cap2; otherwise the years come
    ''' from the settlement's AntiguedadDias. When the key is F03 or Antiguedad is 15 or more, Cap1
    ''' and Total are recomputed, captured entry or not.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS

            C = mCONCEPTOS
            Dim gRoundK As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AntiguedadAños As Double


            If mCONCEPTOS.Item("32A").Capturado = True Then
                AntiguedadAños = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Days become years with a rounding rule: a fraction of 0.49 or more goes up to
                ' the next whole year, and a smaller one keeps the exact fraction. Example: 2,010
                ' days are 5.507, giving 6, while 2,000 days are 5.479 and stay 5.479.
                AntiguedadAños = mFINIQUITO.AntiguedadDias
                AntiguedadAños = AntiguedadAños / 365
                If (AntiguedadAños - Decimal.Truncate(AntiguedadAños)) >= 0.49 Then
                    AntiguedadAños = Decimal.Truncate(AntiguedadAños) + 1
                Else
                    AntiguedadAños = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' A year count of 0 or less skips the recalculation and leaves Total as captured or as
            ' it was.
            If AntiguedadAños > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 is years × Antiguedad × 365, and Total is that figure times the daily
                    ' wage. Example: 2 years and Antiguedad 1 give Cap1 730, and at 500 a day a
                    ' total of 365,000. The block below yields the same figures.
                    mCONCEPTOS.Item("32A").Cap1 = AntiguedadAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = AntiguedadAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Whatever path ran, 32A ends wholly taxable, and it is not added to PGR1 here.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR GRATIFICACION DE RETIRO 32B
    '****************************************************************************************************
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 32B takes Cap1 as its amount when captured. Otherwise it is left exactly as it
        ' was, with no exempt or taxable split.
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

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR PRIMA DE ANTIGUEDAD "33"
    '****************************************************************************************************
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Concept 33 is priced at a daily rate limited to twice a base (UMA when AplicaUma is
        ' "SI", else SalarioMinimoDf). A captured Cap1 is multiplied by that rate, and a captured
        ' Cap2 is taken as the amount. Uncaptured, the amount is rate × the settlement's
        ' PrimaAntiguedad × rounded years, computed only for key F03 or Antiguedad of 15 or more;
        ' otherwise 33 keeps its previous values.
        Try
            Dim Antiguedad As Double
            Dim ISRIngresoExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If Not mCONCEPTOS.Item("33").Cap1 = 0 Then
                    ' Example: a base of 250 limits the rate to 500. A wage of 700 uses 500, and a
                    ' wage of 450 uses 450.
                    If mTRABAJADOR.SueldoDiario > ISRIngresoExento * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (ISRIngresoExento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years round up from a fraction of 0.49 and truncate below it, so 7.49 gives
                    ' 8 and 7.48 gives 7. Unlike 32A, a smaller fraction is dropped rather than
                    ' kept.
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > ISRIngresoExento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a rate of 500, PrimaAntiguedad 12 and 8 years give 48,000. Cap1
                        ' records PrimaAntiguedad, not a day count, and no Exento or Gravado is
                        ' set.
                        mCONCEPTOS.Item("33").Total = ISRIngresoExento * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
                ' This block computes the same figures as the F03 block, so when both apply the
                ' second assignment matches the first.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > ISRIngresoExento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ISRIngresoExento * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds concept 40B to PGR1 as wholly taxable. A captured Cap1 replaces its total; otherwise
    ''' the total it already holds from earlier steps is used. The PGR1 addition happens whether or
    ''' not the concept was captured.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc
                Dim ValorMensual As Double
                Dim ValorQuincena As Double
                Dim FactorDias As Double
                T = mTRABAJADOR
                If mCONCEPTOS.Item("40B").Capturado = True Then
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles concept 41A as wholly taxable and adds it to PGR1. When captured, Cap2 wins over
    ''' Cap1 as the amount and the same amount is copied into concept 53E. When not captured, the
    ''' existing total is used and 53E is untouched.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc
                Dim ValorMensual As Double
                Dim ValorQuincena As Double
                Dim FactorDias As Double
                T = mTRABAJADOR
                If mCONCEPTOS.Item("41A").Capturado = True Then
                    If Not mCONCEPTOS.Item("41A").Cap2 = 0 Then
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                    Else
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                    End If
                    mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                mCONCEPTOS.Item("41A").Exento = 0
                mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C is priced as Cap1 days × daily wage and mirrored into 40B with nothing
    ''' exempt. ProcesarCalculoFiniquito runs p_40B_PREMIO_PUNTUALIDAD_A_FIN_ before this, so the
    ''' mirrored 40B total is not part of what that method added to PGR1. 41C itself is added to
    ''' PGR1 whether captured or not.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc
                Dim ValorMensual As Double
                Dim ValorQuincena As Double
                Dim FactorDias As Double
                T = mTRABAJADOR
                If mCONCEPTOS.Item("41C").Capturado = True Then
                    ' Example: Cap1 2 at a wage of 500 gives 1,000 in both 41C and 40B.
                    mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * T.SueldoDiario

                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                mCONCEPTOS.Item("41C").Exento = 0
                mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR LIQUIDACION DE FONDO DE AHORRO DEL TRABAJADOR "44"
    '****************************************************************************************************
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Settles concept 44 as a wholly exempt amount and starts the EX44 total. Captured, the
        ' first non-zero of Cap1, Cap2 and Cap3 is the amount. Otherwise it is the Saldo of
        ' balance entry 54 plus this period's concept 42. p_44A_LiquidacionFondoAhorroEmpresa then
        ' adds to EX44, so this method must run first.
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    ' EX44 is assigned, not added to, which clears any earlier value before 44A
                    ' accumulates onto it.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' A missing balance entry leaves Total and Exento as they were, and concept 42
                    ' is still added on top. Example: a balance of 3,000 and a 42 of 200 give
                    ' 3,200, all exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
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

    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' This mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using balance
            ' entry 54A. Its exempt amount is added to EX44, so after both run EX44 holds the two
            ' together. Example: balances of 3,000 each and a 42 of 200 give 3,200 each and EX44
            ' of 6,400.
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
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
    ''' Computes concept 45 and mirrors it into 49, which carries the exempt and taxable split.
    ''' Captured, Cap1 is the amount and is wholly exempt. Otherwise the amount is daily wage ×
    ''' counted days × a factor chosen by worker type, and the exempt part is capped at one daily
    ''' base per counted day.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' T is declared outside the Try so the error message can include the worker key.
        Dim T As CLS_TRABAJADORc
        Try
            Dim mTRABAJADORSindicalizado As String
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim Factor As Double
            Dim mDiasValesProporcion As Double
            Dim P As CLS_PERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS
            Dim mDiasTrabajadosAcumulados As Double
            Dim mMaximoMensual As Double
            Dim mMaximoQuincena As Double
            Dim mMaximoValesF07 As Double
            Dim mValesMensuales As Double
            Dim mDiasTrabajados As Integer
            Dim mValesFiniquito As Double
            Dim mAniversario As Date
            Dim mDiasProporcionISPT As Integer
            Dim mTVALES As DataRow()
            Dim mINFO As String
            Dim mValesDiasF07 As Integer
            Dim ValorDiasPagoISPT As Integer

            P = mPERIODO
            T = mTRABAJADOR
            C = mCONCEPTOS
            A = mANUALES
            'Dias Vigentes Totales vs Dias Trabajados a la Fecha Actualizados en cada nomina y finiquito

            Dim mDiasHastaTrabajador As Double
            mDiasHastaTrabajador = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(T.Clave.Trim, P.Ejercicio, P.MesAcumula)
            mDiasHastaTrabajador += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(T.Clave.Trim, P.Ejercicio, P.MesAcumula)

            ' DNOM takes precedence whenever it is non-zero, and DVIG is used only when DNOM is 0.
            ' With both at 0 no branch runs and the count stays 0 before SEPD and DPEND are added.
            If (C.Item("DVIG").Total <> 0 And C.Item("DNOM").Total = 0) Then
                mDiasTrabajados = C.Item("DVIG").Total
            ElseIf (C.Item("DVIG").Total = 0 And C.Item("DNOM").Total <> 0) Then
                mDiasTrabajados = C.Item("DNOM").Total
            ElseIf (C.Item("DVIG").Total <> 0 And C.Item("DNOM").Total <> 0) Then
                mDiasTrabajados = C.Item("DNOM").Total
            End If
            ' Storing in the Integer rounds any fractional day totals to whole days.
            mDiasTrabajados = mDiasTrabajados + C.Item("SEPD").Total + C.Item("DPEND").Total


            Dim mFactorOtros As Double
            Dim mFactorSno As Double

            ' The per-day limit is the base (UMA when Exento_UMA is set, else SalarioMinimoDf).
            ' Multiplying by 30 and dividing by 30 again leaves base × days, so a base of 250 and
            ' 15 days give 3,750.
            mFactorSno = IIf(C.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mFactorOtros = mFactorSno * 30
            mDiasValesProporcion = mFactorOtros
            mDiasValesProporcion = (mDiasValesProporcion / 30) * mDiasTrabajados

            Dim ValesDespensaExentos As Double
            Dim mFactorVales As Double

            ValesDespensaExentos = 0
            C.Item("45").Total = ValesDespensaExentos

            If C.Item("45").Capturado = True Then
                ValesDespensaExentos = C.Item("45").Cap1
                C.Item("45").Total = ValesDespensaExentos
                C.Item("49").Total = C.Item("45").Total

                C.Item("EX49").Total = ValesDespensaExentos
                C.Item("49").Exento = ValesDespensaExentos
                C.Item("49").Gravado = C.Item("49").Total - C.Item("49").Exento

            Else
                ' A worker type starting with S takes the ValesDespensaSp factor, and any other
                ' type takes ValesDespensaCp.
                If Mid(T.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFactorVales = gPARAMS02.ValesDespensaSp
                Else
                    mFactorVales = gPARAMS02.ValesDespensaCp
                End If
                ' Example: a wage of 400, 15 days and factor 0.1 give 600, below the 3,750 limit,
                ' so all 600 is exempt. Above the limit, only the limit is exempt and the rest of
                ' 49 is taxable.
                ValesDespensaExentos = T.SueldoDiario * mDiasTrabajados * mFactorVales
                C.Item("45").Total = ValesDespensaExentos

                Dim mExtento As Double
                ' Concept 45 itself gets no Exento or Gravado. The split lives on 49 and EX49, and
                ' nothing is added to PGR1 here.
                mExtento = IIf(C.Item("45").Total <= mDiasValesProporcion, C.Item("45").Total, mDiasValesProporcion)
                C.Item("49").Total = C.Item("45").Total

                C.Item("EX49").Total = mExtento
                C.Item("49").Exento = mExtento
                C.Item("49").Gravado = C.Item("49").Total - C.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '****************************************************************************************************
    '           FUNCION PARA CALCULAR COMPLEMENTO DE VALES 45A
    '****************************************************************************************************
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 45A as a wholly taxable amount added to PGR1. Only a captured entry
        ' produces a value: Cap2 as an amount, or Cap1 as a 30-day figure prorated over this
        ' period's net days and capped. An uncaptured entry stays at 0 after the reset.
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc
                Dim A As CLS_COLLECTION_CONCEPTOS
                Dim P As CLS_PERIODO
                T = mTRABAJADOR
                A = mANUALES
                P = mPERIODO

                .Item("45A").Total = 0
                T.LoadKardexBasico()
                Dim mDiasTrabajados As Double
                Dim mDiasTrabajadosAcumulados As Double
                Dim mDiasTotales As Double

                Dim mDiasDelMes As Double    'Dias del mes
                mDiasDelMes = System.DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

                ' Net days add DVIG, DVAC, SEPD, DPEND and DIASO and subtract DAUS, all from the
                ' current period's concepts.
                mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasTrabajados = mDiasTrabajados - .Item("DAUS").Total + .Item("DIASO").Total
                mDiasTrabajadosAcumulados = A.Item("DVIG").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual
                mDiasTrabajadosAcumulados = mDiasTrabajadosAcumulados - A.Item("DAUS").AcumuladoMensual + A.Item("DIASO").AcumuladoMensual
                mDiasTotales = mDiasTrabajados + mDiasTrabajadosAcumulados
                Dim mFactorOtros As Double
                Dim mFactorSno As Double
                ' The cap is 30 bases (UMA when AplicaUma is "SI", else SalarioMinimoDf) rounded
                ' to a whole number. Example: a base of 248.93 gives 7,467.9, rounded to 7,468.
                mFactorSno = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mFactorOtros = mFactorSno * 30
                mFactorOtros = Math.Round(mFactorOtros, 0)
                If .Item("45A").Capturado = True Then
                    If Not .Item("45A").Cap2 = 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 3,000 and 12 net days give 3,000/30 × 12 = 1,200, which is
                        ' under the cap.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * (mDiasTrabajados)
                        If .Item("45A").Total > mFactorOtros Then
                            .Item("45A").Total = mFactorOtros
                        End If
                    End If
                Else

                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************************
    '           FUNCION PARA CALCULAR LIQUIDACION DE CAJA DE AHORRO"49Y"
    '****************************************************************************************************
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Captured, concept 49Y takes the first non-zero of Cap1, Cap2 and Cap3, or 0. Otherwise
        ' it takes the Saldo of balance entry 64 and, without that entry, keeps its previous
        ' total. No exempt split or PGR1 addition is made.
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR LIQUIDACION INTERESES DE CAJA DE AHORRO"49Z"
    '****************************************************************************************************
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 49Z follows the same captured-input rule as 49Y. An uncaptured entry is left
            ' untouched.
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try

            ' The tax step is handed to CalculaISRFiniquitoIncisoC with the settlement's
            ' AplicaPagoSubs flag. Because the method is Overridable, a derived class can replace
            ' the whole step.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR DESCUENTO DE VALES DE DESPENSA "53"
    '****************************************************************************************************
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO 53
        '****************************************************************************************************
        Try
            ' Concept 53 deducts a captured Cap1, or else the total of concept 45 set earlier by
            ' p_45_ValesDespensa_FIN, with a negative 45 treated as 0.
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

    '******************************************************************************
    '                 Devolucion de fondo de ahorro del Trabajador
    '******************************************************************************
    Function d_54B_DevFondoAhorroTrabajador( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 54B is balances 54 and 54A plus twice this period's concept 42, less what 54B
        ' has already accumulated in the year. Captured, the first non-zero of Cap1–Cap3 is used.
        ' Example: balances of 3,000 and 3,000, a 42 of 200 and 1,000 accumulated give 5,400.
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim mExentos As Double
            Dim mAcumuladoExentos As Double

            mAcumuladoExentos = mANUALES.Item("54B").AcumuladoAnual


            'Si existe capturado
            With mCONCEPTOS.Item("54B")
                C = mCONCEPTOS
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without the 54 entry, the total is left as it was.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (C.Item("42").Total * 2) - mAcumuladoExentos
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR CUOTA SINDICAL"58"
    '****************************************************************************************************
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim C As CLS_COLLECTION_CONCEPTOS
                Dim P As CLS_PERIODO
                Dim T As CLS_TRABAJADORc
                Dim A As CLS_COLLECTION_CONCEPTOS
                C = mCONCEPTOS
                P = mPERIODO
                T = mTRABAJADOR
                A = mANUALES

                Dim gRoundK As Double = IIf(C.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Concept 58 is rebuilt from 0 on each call: a captured Cap1 or, when DVIG is
                ' non-zero, a flat amount or a company-specific formula. With DVIG at 0 the
                ' deduction stays 0.
                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If C.Item("DVIG").Total <> 0 Then
                        ' And binds tighter than Or. The flat CuotaSindicalMonto therefore applies
                        ' to category S with a non-zero amount in a company other than 001, 002,
                        ' 003, 004, 006, 009 and 012. It also applies to any company 005 worker
                        ' whose branch key is not 005, whatever the category.
                        If T.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (T.ClaveCompania.Trim <> "001" And T.ClaveCompania.Trim <> "002" And T.ClaveCompania.Trim <> "003" And T.ClaveCompania.Trim <> "004" And T.ClaveCompania.Trim <> "006" And T.ClaveCompania.Trim <> "012" And T.ClaveCompania.Trim <> "009") Or (T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            ' Category S workers in companies 003 and 009 get a formula here. In
                            ' the other listed companies, and wherever CuotaSindicalMonto is 0,
                            ' the total stays 0.
                            If T.CategoriaFactor.Trim = "S" Then
                                If T.ClaveCompania.Trim = "003" Then
                                    ' Company 003 deducts 3% of the wage per DNOM day, so a wage
                                    ' of 400 and 15 days give 180.
                                    .Item("58").Total = T.SueldoDiario * 0.03 * C.Item("DNOM").Total
                                End If

                                If T.ClaveCompania.Trim = "009" And C.Item("DNOM").Total > 0 Then
                                    ' Company 009 deducts twice CuotaSindicalMonto less the 58A
                                    ' amount accumulated in the month, only when DNOM is positive.
                                    ' Example: a monthly amount of 100 and 40 accumulated give
                                    ' 160.
                                    .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - A.Item("58A").AcumuladoMensual
                                End If
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim C As CLS_COLLECTION_CONCEPTOS
                Dim A As CLS_COLLECTION_CONCEPTOS
                Dim P As CLS_PERIODO
                Dim T As CLS_TRABAJADORc
                C = mCONCEPTOS
                A = mANUALES
                P = mPERIODO
                T = mTRABAJADOR
                ' Concept 58A is topped up to 69 a month for category S workers in companies 009
                ' and 012 with at least one DNOM day. Captured, Cap1 is used; otherwise 40
                ' accumulated gives 29. At 69 or more the total is not set and keeps what it held.
                If T.ClaveCompania.Trim = "009" Or T.ClaveCompania.Trim = "012" Then
                    If T.CategoriaFactor.Trim = "S" And C.Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If A.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - A.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim C As CLS_COLLECTION_CONCEPTOS
                Dim A As CLS_COLLECTION_CONCEPTOS
                Dim P As CLS_PERIODO
                Dim T As CLS_TRABAJADORc
                C = mCONCEPTOS
                A = mANUALES
                P = mPERIODO
                T = mTRABAJADOR
                ' This applies the same rule as d_58A_SEGURO_VIDA_CROC_FIN_ to concept 58B with a
                ' monthly target of 5, so 3 accumulated gives 2.
                If T.ClaveCompania.Trim = "009" Or T.ClaveCompania.Trim = "012" Then
                    If T.CategoriaFactor.Trim = "S" And C.Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If A.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - A.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim P As CLS_PERIODO
            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim A As CLS_COLLECTION_CONCEPTOS


            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS
            A = mANUALES
            ' Concept 66 is charged only when concept 56 has a non-zero total, and is zeroed
            ' otherwise. Captured, the first non-zero of Cap1–Cap3 is used, and all three at zero
            ' give 0. Otherwise it tops the bimonthly accumulation up to PolizaSeguroInfonavit: a
            ' policy of 15 with 10 accumulated gives 5, and anything at or above the policy gives
            ' 0.
            If C.Item("56").Total <> 0 Then
                If C.Item("66").Capturado = True Then
                    If Not C.Item("66").Cap1 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap1
                    ElseIf Not C.Item("66").Cap2 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap2
                    ElseIf Not C.Item("66").Cap3 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap3
                    Else
                        C.Item("66").Total = C.Item("66").Cap1
                    End If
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

    '****************************************************************************************************
    '           FUNCION PARA CALCULAR SOBREGIRO (DESCUENTO POR DEVOLUCION DE SALARIO)"99"
    '****************************************************************************************************
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim T As CLS_TRABAJADORc
            Dim P As CLS_PERIODO

            C = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO
            With C.Item("99")
                ' Concept 99 takes Cap1 when captured. Otherwise its total is left unchanged.
                If .Capturado = True Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Contador de Dias de Incapacidad Enfermedad general
        'Contador de Dias de Incapacidad de Maternidad
        '****************************************************************************************************
        Try
            Dim mRefResult As System.Data.DataRow()
            Dim mINFO As String
            Dim mTAUS As DataTable

            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim P As CLS_PERIODO
            Dim mDiasIncapacidadEG As Integer
            Dim mDiasIncapacidadMAT As Integer

            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            mDiasIncapacidadEG = 0
            mDiasIncapacidadMAT = 0
            With C
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicio = P.FechaCorteInicial
                        mFechaFin = P.FechaCorteFinal
                    Else
                        mFechaInicio = P.FechaInicial
                        mFechaFin = P.FechaFinal
                    End If

                    ' A last-movement date inside the window moves the start forward to it, so
                    ' absences before that date are not counted.
                    If T.FechaUltimoMov >= mFechaInicio And T.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = T.FechaUltimoMov
                    End If

                    Dim mDiasIncapacidad As Integer = 0

                    mTAUS = T.GetAusentismos()
                    If mTAUS IsNot Nothing Then
                        mINFO = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        mRefResult = mTAUS.Select(mINFO)
                        ' Each matching row counts as one day, and without an absence table the
                        ' count is 0.
                        mDiasIncapacidad = mRefResult.Length
                    End If
                    .Item("DINCAP").Total = mDiasIncapacidad

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Contador de Dias Falta Injustificada
        '****************************************************************************************************
        Try
            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim P As CLS_PERIODO
            Dim mDiasInjustificado As Integer

            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            mDiasInjustificado = 0


            With C
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' Uncaptured, DIASF is computed only when PagoVigencia is "NO". With any other
                    ' value, the total is left as it was.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mINFO As String
                        Dim mRefResult As System.Data.DataRow()

                        Dim mFechaInicio As Date
                        Dim mFechaFin As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicio = P.FechaCorteInicial
                            mFechaFin = P.FechaCorteFinal
                        Else
                            mFechaInicio = P.FechaInicial
                            mFechaFin = P.FechaFinal
                        End If

                        If T.FechaUltimoMov >= mFechaInicio And T.FechaUltimoMov <= mFechaFin Then
                            mFechaInicio = T.FechaUltimoMov
                        End If


                        mINFO = "(cve146='" & T.Clave.Trim & "')"
                        ' The count uses only the worker key, matched against the cve146 column of
                        ' gdtFALTAS.
                        mRefResult = gdtFALTAS.Select(mINFO)
                        mDiasInjustificado = mRefResult.Length

                        ' Payroll type 1 caps the count at 6, so 8 rows give 6.
                        If T.ClaveTipoNomina.Trim = "1" And mDiasInjustificado > 6 Then
                            mDiasInjustificado = 6
                        End If

                        .Item("DIASF").Cap1 = mDiasInjustificado
                        .Item("DIASF").Total = mDiasInjustificado
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    '****************************************************************************************************
    '****************************************************************************************************
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Contador de Dias Trabajados, Dias Ausentismos y Dias Netos
        '****************************************************************************************************
        Dim T As CLS_TRABAJADORc
        ' DVIG is days worked minus DVAC, floored at 0, unless Cap1 is non-zero or the entry is
        ' flagged, in which case Cap1 is used. When PagoConfianza is set, a non-SA worker in a
        ' month-end period of 15 or more days with more than 15 days worked is limited to 15. DVAC
        ' must be filled before this runs.
        Try

            Dim P As CLS_PERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim mDiasIncapacidad As Integer = 0

            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS
            If C.Item("DVIG").Cap1 <> 0 Or C.Item("DVIG").Capturado = True Then
                C.Item("DVIG").Total = C.Item("DVIG").Cap1
            Else

                If gPARAMS02.PagoConfianza = True Then
                    If T.TipoTrabajador.Trim <> "SA" And P.IsMesFin = True Then
                        ' Example: a 16-day month-end period with 16 days worked and 2 vacation
                        ' days gives 15 − 2 = 13. With 14 days worked it gives 14 − 2 = 12.
                        If P.Dias >= 15 And T.DiasTrabajados > 15 Then
                            C.Item("DVIG").Total = 15 - C.Item("DVAC").Total
                        Else
                            C.Item("DVIG").Total = T.DiasTrabajados - C.Item("DVAC").Total
                        End If
                    Else
                        C.Item("DVIG").Total = T.DiasTrabajados - C.Item("DVAC").Total
                    End If

                Else
                    C.Item("DVIG").Total = T.DiasTrabajados - C.Item("DVAC").Total
                End If

            End If


            'Dias Vigentes Totales
            If C.Item("DVIG").Total < 0 Then
                ' A negative captured Cap1, or more vacation days than days worked, both end at 0.
                C.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Contador de Dias Trabajados, Dias Ausentismos y Dias Netos
        '****************************************************************************************************
        Try

            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim P As CLS_PERIODO
            Dim mTAUS As DataTable
            Dim mINFO As String
            Dim mRefResult As System.Data.DataRow()
            Dim mTotalDias As Integer

            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            Dim FechaInicialDatePartFilter As Integer
            Dim AnioInicialPartFilter As Integer
            ' These steps build the 23rd of the month before the cut-off end and the 22nd of its
            ' own month. A January cut-off steps back to month 12 of the previous year.
            FechaInicialDatePartFilter = ((((CType(P.FechaCorteFinal.Month.ToString, Integer)) - 1)))
            AnioInicialPartFilter = P.FechaCorteFinal.Year.ToString
            If FechaInicialDatePartFilter <= 0 Then
                FechaInicialDatePartFilter = 12
                AnioInicialPartFilter -= 1
            End If

            Dim FechaInicialDateFilter As Date
            FechaInicialDateFilter = CDate("23" + "/" + CStr(FechaInicialDatePartFilter) + "/" + CStr(AnioInicialPartFilter))

            Dim FechaFinalDateFilter As Date
            FechaFinalDateFilter = CDate("22" + "/" + P.FechaCorteFinal.Month.ToString + "/" + P.FechaCorteFinal.Year.ToString)

            mTAUS = T.GetAusentismos()
            If mTAUS IsNot Nothing Then
                ' The # delimiters make DataTable.Select read these dates in month/day/year order,
                ' so the fixed MM/dd/yyyy format is used.
                mINFO = "(fecha_ausentismo>=#" & Format(P.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(P.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mRefResult = mTAUS.Select(mINFO)
                mTotalDias = mRefResult.Length
            End If
            With C
                'Monto de Dias de Ausentismos
                .Item("DAUS").Total = 0
                ' Example: DVIG 15 with 3 counted absences leaves 12, and 18 absences leave 0.
                .Item("DAUS").Total = mTotalDias

                '***********************************************************Dias Netos Vigentes
                .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Total
                '***********************************************************Dias Netos Modulo
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    'Calcula el Total de la Nomina en Efectivo
    '****************************************************************************************************
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim mNeto As Double
            Dim mDecimales As Double

            C = mCONCEPTOS
            ' Net pay is rounded to whole units, and the removed remainder is booked as REDO and
            ' added to DEDU, so PERC − DEDU equals the rounded TOTA.
            C.Item("TOTA").Total = C.Item("PERC").Total - C.Item("DEDU").Total

            ' Example: a net of 8,500.37 rounds to 8,500 with REDO 0.37. A net of 8,500.62 rounds
            ' to 8,501 with REDO −0.38, which lowers DEDU. Math.Round sends halves to the even
            ' whole, so 8,500.50 gives 8,500.
            mNeto = Math.Round(C.Item("TOTA").Total, 0)

            mDecimales = C.Item("TOTA").Total - mNeto
            mDecimales = Math.Round(mDecimales, 2)

            C.Item("REDO").Total = mDecimales

            C.Item("TOTA").Total = mNeto

            C.Item("DEDU").Total = C.Item("DEDU").Total + C.Item("REDO").Total


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' This delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ with the same worker,
            ' period and concepts. ProcesarCalculoFiniquito calls it right after concepts 32
            ' through 33 are set.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' Runs the settlement for one worker in dependency order: day counters, then earnings,
        ' then the gross, exempt and taxable totals, then tax and deductions, then provisions and
        ' final totals. Each step reads what earlier steps left in mCONCEPTOS, so moving a call
        ' changes results.
        Try
            ' Counters come first because the earnings below read DIASF, DINCAP, DAUS, DVAC, DVIG
            ' and DNOM.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' SEPD is computed here only for SEMANAL periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_10_HORAS_EXTRAS_FIN resets concepts 10, 11 and EX10 and adds their taxable parts
            ' to PGR1, so it must run before PGR1 is totalled.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, because it fills
            ' DVAC and may seed concept 21, which decides the path 21 takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Placed after concepts 32, 32A, 32B and 33 are priced, so their totals are available
            ' to it.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is settled into PGR1 before p_41C_PREMIO_ASISTENCIA_CC_FIN_ copies the 41C
            ' amount into it.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed before the 44 and 44A liquidations, which add its total to
            ' their balances. 44 runs before 44A because it resets EX44.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Concept 45 is set here so d_53_VALES_DESPENSA_FIN can deduct it later.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The gross, exempt and taxable totals are built only after every earning, including
            ' fnAplicaPercepciones, has been set.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after those totals, using the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 56 and 66 are attempted only when DVIG is positive, and
            ' d_66_SEGURO_VIVIENDA_FIN_ also reads the 56 total set here.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and then DEDU are recomputed after the deductions and provisions, leaving the
            ' final totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
