' Computes the payroll concepts of a finiquito on one shared concept collection keyed by concept
' code, such as "10", "20A", "EX30" or "PGR1". Each method either takes the user's captured values
' (Capturado with Cap1 to Cap3) or derives an amount from the worker, period and finiquito data
' and the global gPARAMS02 parameters. It then writes Total, Exento and Gravado, and many methods
' also add the taxable part to the running PGR1 total. ProcesarCalculoFiniquito runs everything in
' a fixed order: day counts, then perceptions and their exemptions, then taxable totals, ISR and
' deductions, and finally provisions and net totals. Later steps read values that earlier steps
' wrote, such as DVAC, DVIG, 42, 45 and EX10. Every method shown here catches its own exceptions
' and reports them in a MessageBox, so one failing step does not stop the rest of the sequence.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Specialises the CLS_CALDENOR2_029 calculation for finiquitos. The class keeps no per-calculation
''' state of its own. All inputs and results travel through the collections passed to each method
''' and through the globals gPARAMS02, gdtVACACIONESSALDOS and gdtFALTAS. The Functions declare no
''' return type and return nothing useful, so their only output is the concepts they change.
''' </summary>
Public Class CLS_CALDENOR2_029_fin
    Inherits CLS_CALDENOR2_029

    Dim OPERACION As String

    ''' <summary>
    ''' Computes concepts 10 and 11 from hours, and 17 and 18 from days, and splits each into exempt
    ''' and taxable parts. Concepts 10, 17 and 18 share one exempt cap that is used up in that
    ''' order. The cap is tracked through EX10, EX17 and EX18, so 17 and 18 must be computed after
    ''' 10 within this call.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'TIEMPO EXTRA DOBLE
            CONCEPTOS.item("10").Total = 0
            ' Only 10, 11 and EX10 are cleared on entry. 17 and 18 keep any Total they already
            ' hold when their captures do not match either pattern below.
            CONCEPTOS.item("11").Total = 0
            CONCEPTOS.item("EX10").Total = 0
            Dim ValorHrExtra As Integer = 2
            ' The multiplier comes from concept 10's Cap1 even when it is applied to the caps of
            ' 17 and 18. For example, Cap1 = 6 gives 1 and Cap1 = 9 gives 2.
            ValorHrExtra = IIf(CONCEPTOS.item("10").Cap1 < 9, 1, 2)
            If CONCEPTOS.item("10").Capturado = True Then
                ' Hours only: the hourly rate is SueldoDiario / 8, paid double. Example: with
                ' SueldoDiario 400 and Cap1 = 6, Total = 50 × 2 × 6 = 600. If Cap1 and Cap2 are
                ' both set, or both are zero, Total stays at the 0 set above.
                If CONCEPTOS.item("10").Cap1 <> 0 And CONCEPTOS.item("10").Cap2 = 0 Then
                    CONCEPTOS.item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * CONCEPTOS.item("10").Cap1
                End If

                ' Amount only: a captured Cap2 is taken as the Total as it stands.
                If CONCEPTOS.item("10").Cap1 = 0 And CONCEPTOS.item("10").Cap2 <> 0 Then
                    CONCEPTOS.item("10").Total = CONCEPTOS.item("10").Cap2
                End If

                ' Exento_UMA selects the daily base for the cap. The cap is five times that base,
                ' times the multiplier. With a base of 100 and a multiplier of 1, TopeExento =
                ' 500.
                Dim MontoUMA As Double = IIf(CONCEPTOS.item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TopeExento As Double = MontoUMA * 5 * ValorHrExtra

                ' A worker earning no more than SalarioMinimoDf gets the whole amount as exempt.
                ' In that case nothing is added to PGR1 and Gravado works out to 0.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX10").Total = CONCEPTOS.item("10").Total
                    CONCEPTOS.item("10").Exento = CONCEPTOS.item("10").Total
                    CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                Else
                    ' Half the amount is exempt while that half fits under the cap. Example: Total
                    ' 600 with cap 500 gives a half of 300, which fits. So EX10 = 300, Exento =
                    ' 300, Gravado = 300, and PGR1 grows by 300.
                    If CONCEPTOS.item("10").Total / 2 <= TopeExento Then
                        CONCEPTOS.item("EX10").Total = CONCEPTOS.item("10").Total / 2
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("10").Total / 2
                        CONCEPTOS.item("10").Exento = CONCEPTOS.item("10").Total / 2
                        CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                    Else
                        ' When half the amount exceeds the cap, the exempt part is the cap itself.
                        ' Example: Total 1200 with cap 500 gives EX10 = 500, and PGR1 grows by
                        ' 700.
                        CONCEPTOS.item("EX10").Total = TopeExento
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("10").Total - TopeExento
                        CONCEPTOS.item("10").Exento = TopeExento
                        CONCEPTOS.item("10").Gravado = CONCEPTOS.item("10").Total - CONCEPTOS.item("10").Exento
                    End If
                End If
            End If

            'TIEMPO EXTRO TRIPLE
            If CONCEPTOS.item("11").Capturado = True Then
                ' Concept 11 uses a triple hourly rate from Cap1 hours and is fully taxable.
                ' Example: SueldoDiario 400 and Cap1 = 2 give 50 × 3 × 2 = 300, all of it added to
                ' PGR1.
                CONCEPTOS.item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS.item("11").Cap1
                CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("11").Total
                CONCEPTOS.item("11").Exento = 0
                CONCEPTOS.item("11").Gravado = CONCEPTOS.item("11").Total - CONCEPTOS.item("11").Exento
            End If

            ' Concept 17 takes Cap1 as days at double the full SueldoDiario, not at the /8 hourly
            ' rate. Example: 400 × 2 × 1 = 800. A lone Cap2 is taken as an amount.
            If CONCEPTOS.item("17").Capturado = True Then
                If CONCEPTOS.item("17").Cap1 <> 0 And CONCEPTOS.item("17").Cap2 = 0 Then
                    CONCEPTOS.item("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.item("17").Cap1
                End If

                If CONCEPTOS.item("17").Cap1 = 0 And CONCEPTOS.item("17").Cap2 <> 0 Then
                    CONCEPTOS.item("17").Total = CONCEPTOS.item("17").Cap2
                End If

                Dim MontoUMA As Double = IIf(CONCEPTOS.item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TopeExento As Double = MontoUMA * 5 * ValorHrExtra

                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX17").Total = CONCEPTOS.item("17").Total
                    CONCEPTOS.item("17").Exento = CONCEPTOS.item("17").Total
                    CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                Else
                    ' The cap left for 17 is TopeExento minus what EX10 already used. Example: cap
                    ' 500, EX10 = 300 and Total 800 give 400 + 300 = 700, which is over 500. So
                    ' EX17 = 200 and PGR1 grows by 600.
                    If CONCEPTOS.item("17").Total / 2 + CONCEPTOS.item("EX10").Total <= TopeExento Then
                        CONCEPTOS.item("EX17").Total = CONCEPTOS.item("17").Total / 2
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("17").Total / 2
                        CONCEPTOS.item("17").Exento = CONCEPTOS.item("17").Total / 2
                        CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                    Else
                        ' Exempt is whatever remains of the shared cap after EX10. The rest of 17
                        ' goes to PGR1 and Gravado.
                        CONCEPTOS.item("EX17").Total = TopeExento - CONCEPTOS.item("EX10").Total
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("17").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS.item("17").Exento = TopeExento - CONCEPTOS.item("EX10").Total
                        CONCEPTOS.item("17").Gravado = CONCEPTOS.item("17").Total - CONCEPTOS.item("17").Exento
                    End If
                End If

            End If

            ' Concept 18 follows the same day-based formula and half-exempt rule as 17.
            If CONCEPTOS.item("18").Capturado = True Then
                If CONCEPTOS.item("18").Cap1 <> 0 And CONCEPTOS.item("18").Cap2 = 0 Then
                    CONCEPTOS.item("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS.item("18").Cap1
                End If

                If CONCEPTOS.item("18").Cap1 = 0 And CONCEPTOS.item("18").Cap2 <> 0 Then
                    CONCEPTOS.item("18").Total = CONCEPTOS.item("18").Cap2
                End If

                Dim MontoUMA As Double = IIf(CONCEPTOS.item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TopeExento As Double = MontoUMA * 5 * ValorHrExtra

                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.item("EX18").Total = CONCEPTOS.item("18").Total
                    CONCEPTOS.item("18").Exento = CONCEPTOS.item("18").Total
                    CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                Else
                    ' By this point the shared cap has been reduced by both EX10 and EX17. Only
                    ' the remainder can cover half of 18.
                    If CONCEPTOS.item("18").Total / 2 + CONCEPTOS.item("EX10").Total + CONCEPTOS.item("EX17").Total <= TopeExento Then
                        CONCEPTOS.item("EX18").Total = CONCEPTOS.item("18").Total / 2
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("18").Total / 2
                        CONCEPTOS.item("18").Exento = CONCEPTOS.item("18").Total / 2
                        CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                    Else
                        CONCEPTOS.item("EX18").Total = TopeExento - CONCEPTOS.item("EX10").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("18").Total - CONCEPTOS.item("EX18").Total
                        CONCEPTOS.item("18").Exento = TopeExento - CONCEPTOS.item("EX10").Total - CONCEPTOS.item("EX17").Total
                        CONCEPTOS.item("18").Gravado = CONCEPTOS.item("18").Total - CONCEPTOS.item("18").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 and splits it against an exempt cap of one UMA or minimum-wage day per
    ''' counted day. An early exit clears Capturado and leaves Total, EX19 and PGR1 untouched.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The block runs when either capture holds a value or the concept is flagged captured.
            ' With no values at all, none of the inner branches assigns anything.
            If CONCEPTOS.item("19").Cap1 <> 0 Or CONCEPTOS.item("19").Cap2 <> 0 Or CONCEPTOS.item("19").Capturado = True Then

                ' Cap2 takes precedence over Cap1. This path skips the worker-type, department,
                ' position and rest-day exclusions below.
                If CONCEPTOS.item("19").Cap2 <> 0 Then
                    CONCEPTOS.item("19").Total = (CONCEPTOS.item("19").Cap2) * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim MontoUMA As Double = IIf(CONCEPTOS.item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap scales with the number of days. Example: a base of 100 and Cap2 = 2
                    ' give TopeExento = 200.
                    Dim TopeExento As Double = MontoUMA * CONCEPTOS.item("19").Cap2

                    ' Only the part above the cap is taxable and added to PGR1. Example: Total 250
                    ' against a cap of 200 gives EX19 = 200 and PGR1 grows by 50.
                    If CONCEPTOS.item("19").Total > TopeExento Then
                        CONCEPTOS.item("EX19").Total = TopeExento
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("19").Total - TopeExento
                        CONCEPTOS.item("19").Exento = TopeExento
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    Else
                        CONCEPTOS.item("EX19").Total = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Exento = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    End If

                ElseIf CONCEPTOS.item("19").Cap1 <> 0 Then
                    ' InStr does a substring test against the parameter list. A worker code that
                    ' appears anywhere inside the list text counts as excluded.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        p_19_PRIMA_DOMINICAL_FIN_ = Nothing
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        p_19_PRIMA_DOMINICAL_FIN_ = Nothing
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then
                        CONCEPTOS.item("19").Capturado = False
                        p_19_PRIMA_DOMINICAL_FIN_ = Nothing
                        Exit Function
                    End If
                    'Sólo pagara Prima Dominical cuando los descansos NO sean Domingo
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS.item("19").Capturado = False
                        p_19_PRIMA_DOMINICAL_FIN_ = Nothing
                        Exit Function
                    End If

                    ' Example: Cap1 = 2, SueldoDiario 400 and PrimaDominical 0.25 give Total =
                    ' 200. With a base of 100 the cap is 200, so all of it is exempt.
                    CONCEPTOS.item("19").Total = CONCEPTOS.item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim MontoUMA As Double = IIf(CONCEPTOS.item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim TopeExento As Double = MontoUMA * CONCEPTOS.item("19").Cap1

                    If CONCEPTOS.item("19").Total > TopeExento Then
                        CONCEPTOS.item("EX19").Total = TopeExento
                        CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("19").Total - TopeExento
                        CONCEPTOS.item("19").Exento = TopeExento
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    Else
                        CONCEPTOS.item("EX19").Total = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Exento = CONCEPTOS.item("19").Total
                        CONCEPTOS.item("19").Gravado = CONCEPTOS.item("19").Total - CONCEPTOS.item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 20A and DVAC, and prepares concept 21 for the vacation-premium step that
    ''' ProcesarCalculoFiniquito calls next. There are three paths: captured values; a daily accrual
    ''' since the last anniversary; or, for finiquito key F09, a factor-table lookup.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            Dim AnivUltimo As Date
            Dim DiasDif As Integer
            Dim DiasVacCaida As Double
            Dim VacCaida As Double
            Dim DiasVacis As Double
            Dim dblDiasVACPend As Double

            ' Cap1 is read as days at SueldoDiario. Otherwise Cap2 is read as an amount. The
            ' result is fully taxable and added to PGR1.
            If mCONCEPTOS.item("20A").Capturado = True Then

                If mCONCEPTOS.item("20A").Cap1 <> 0 Then
                    mCONCEPTOS.item("20A").Total = mCONCEPTOS.item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS.item("20A").Total = mCONCEPTOS.item("20A").Cap2
                End If
                CONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("20A").Total
                mCONCEPTOS.item("20A").Exento = 0
                mCONCEPTOS.item("20A").Gravado = mCONCEPTOS.item("20A").Total - mCONCEPTOS.item("20A").Exento

            Else
                ' Concept 21 is cleared here so that the seeding step at the end of this method
                ' can refill it from the accrued days.
                If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then


                    mCONCEPTOS.item("21").Cap1 = 0
                    mCONCEPTOS.item("21").Capturado = False

                    dblDiasVACPend = 0
                    ' If the returned anniversary falls after FechaBaja, the start moves back one
                    ' year. Accrual therefore counts from the anniversary that precedes FechaBaja.
                    AnivUltimo = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < AnivUltimo Then
                        AnivUltimo = DateAdd(DateInterval.Year, -1, AnivUltimo)
                    End If

                    ' The +1 counts both end dates. Example: an anniversary on 1 March and a
                    ' FechaBaja of 31 May give 91 + 1 = 92 days.
                    DiasDif = DateDiff(DateInterval.Day, AnivUltimo, mFINIQUITO.FechaBaja) + 1

                    ' Days accrue at PrestacionVacaciones / 365 per day. Example: 12 / 365 × 92 =
                    ' 3.0247 days, worth 1209.86 at SueldoDiario 400.
                    VacCaida = TRABAJADOR.PrestacionVacaciones / 365
                    DiasVacCaida = dblDiasVACPend
                    DiasVacCaida = DiasVacCaida + (VacCaida * DiasDif)

                    DiasVacis = DiasVacCaida * TRABAJADOR.SueldoDiario
                    '20/10/2015


                    Dim PrimaVacac As Double = (DiasVacis + mCONCEPTOS.item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 holds the accrued days, not the amount. DVAC and concept 21 are filled
                    ' from it below.
                    mCONCEPTOS.item("20A").Cap1 = DiasVacCaida
                    mCONCEPTOS.item("20A").Total = DiasVacis

                    ' The accrued amount is added to PGR1 and is fully taxable.
                    CONCEPTOS.item("PGR1").Total += DiasVacis
                    mCONCEPTOS.item("20A").Exento = 0
                    mCONCEPTOS.item("20A").Gravado = mCONCEPTOS.item("20A").Total - mCONCEPTOS.item("20A").Exento

                Else
                    ' F09 pays a fixed number of days from the factor table by whole years of
                    ' service. This branch sets Total, Exento and Gravado but does not add to
                    ' PGR1.
                    If mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        mCONCEPTOS.item("21").Cap1 = 0
                        mCONCEPTOS.item("21").Capturado = False

                        ' Years are rounded from inclusive days / 365 and then kept at a minimum
                        ' of 1. Example: 547 days gives 1.499, which becomes 1; 548 days gives
                        ' 1.501, which becomes 2; 100 days gives 0, which becomes 1.
                        Dim DiasDifIngreso As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasDifIngreso = Math.Round(DiasDifIngreso / 365, 0)
                        DiasDifIngreso = Math.Truncate(DiasDifIngreso)
                        DiasDifIngreso = IIf(DiasDifIngreso <= 0, 1, DiasDifIngreso)

                        Dim DiasVacFact As Double = 0
                        ' The factor table is read for this company and year count, and only
                        ' its first row is used. If it returns Nothing or a table with no
                        ' rows, the days stay 0.
                        Dim dtFactoresDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasDifIngreso)
                        If Not dtFactoresDif Is Nothing AndAlso dtFactoresDif.Rows.Count > 0 Then
                            Dim rowFactoresDif As DataRow = dtFactoresDif.Rows(0)
                            DiasVacFact = IIf(Not IsDBNull(rowFactoresDif("VACACIONES_DIF")), rowFactoresDif("VACACIONES_DIF"), 0)
                        End If
                        mCONCEPTOS.item("20A").Cap1 = DiasVacFact
                        mCONCEPTOS.item("20A").Total = DiasVacFact * TRABAJADOR.SueldoDiario
                        mCONCEPTOS.item("20A").Exento = 0
                        mCONCEPTOS.item("20A").Gravado = mCONCEPTOS.item("20A").Total - mCONCEPTOS.item("20A").Exento
                    End If
                End If
            End If
            ' DVAC receives the vacation days in every path, so later steps such as 45A read the
            ' same figure that 20A used.
            mCONCEPTOS.item("DVAC").Total = mCONCEPTOS.item("20A").Cap1
            ' Concept 21 is seeded with the vacation days and marked captured only when it is not
            ' captured and both Cap3 and Cap1 are 0. p_21_PRIMA_VACACIONAL_FIN_ then takes its
            ' captured branch.
            If mCONCEPTOS.item("21").Cap3 = 0 And mCONCEPTOS.item("21").Capturado = False Then
                If mCONCEPTOS.item("21").Cap1 = 0 And mCONCEPTOS.item("21").Capturado = False Then
                    mCONCEPTOS.item("21").Cap1 = mCONCEPTOS.item("20A").Cap1
                    mCONCEPTOS.item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 20B as the pending vacation balance in days times SueldoDiario, with no exempt
    ''' part. The result is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FINIQUTO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim SaldoVacaciones As Integer = 0
            Dim Prestacion As Integer = 0
            Dim DuracionSaldo As Integer = 0


            ' A captured balance uses only Cap1. Prestacion and DuracionSaldo stay 0, and the
            ' unconditional writes below set Cap2 and Cap3 to 0.
            If CONCEPTOS.item("20B").Capturado = True Then
                SaldoVacaciones = CONCEPTOS.item("20B").Cap1
            Else
                If FINIQUTO.PagaVac = "SI" Then

                    Dim SALDOVAC As DataRow()
                    ' The balance table is filtered by worker key. Doubling any quote keeps it
                    ' from ending the filter literal early. Only the first matching row is used.
                    SALDOVAC = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(FINIQUTO.ClaveTrabajador, "'", "''") & "'")

                    If SALDOVAC.Length > 0 Then
                        ' SaldoVacaciones is an Integer, so a fractional SALDO is converted to
                        ' whole days before the amount is computed.
                        SaldoVacaciones = SALDOVAC(0)("SALDO")
                        Prestacion = SALDOVAC(0)("PRESTACION")
                        DuracionSaldo = SALDOVAC(0)("DURACION")
                        CONCEPTOS.item("20B").Cap1 = SaldoVacaciones
                        CONCEPTOS.item("20B").Cap2 = Prestacion
                        CONCEPTOS.item("20B").Cap3 = DuracionSaldo
                    End If
                End If
            End If

            ' These writes run in every path. A worker with PagaVac other than "SI", or with no
            ' balance row, ends with 0 in Cap1 to Cap3 and a Total of 0.
            CONCEPTOS.item("20B").Cap1 = SaldoVacaciones
            CONCEPTOS.item("20B").Cap2 = Prestacion
            CONCEPTOS.item("20B").Cap3 = DuracionSaldo


            ' Example: a balance of 5 days at SueldoDiario 400 gives Total 2000, all of it
            ' Gravado.
            CONCEPTOS.item("20B").Total = SaldoVacaciones * TRABAJADOR.SueldoDiario
            CONCEPTOS.item("20B").Exento = 0
            CONCEPTOS.item("20B").Gravado = CONCEPTOS.item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Chooses how concept 21 is computed. The captured path is taken when 21 is flagged captured
    ''' or has Cap3 set; otherwise the proportional path is used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Because p_20A_VacacionesProporcion seeds 21 as captured whenever Cap1 and Cap3 are
            ' 0, the captured path is normally taken after that method has run.
            If CONCEPTOS.item("21").Capturado = True Or CONCEPTOS.item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and then splits it against an annual exempt limit. The limit is reduced
    ''' by exempt amounts already accumulated in the year through mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' In the captured path Cap1 or Cap2 is taken directly as an amount, not as days, and
            ' the first nonzero one wins.
            If CONCEPTOS.item("30").Capturado = True Then
                If CONCEPTOS.item("30").Cap1 <> 0 Then
                    CONCEPTOS.item("30").Total = CONCEPTOS.item("30").Cap1
                ElseIf CONCEPTOS.item("30").Cap2 <> 0 Then
                    CONCEPTOS.item("30").Total = CONCEPTOS.item("30").Cap2
                Else
                    CONCEPTOS.item("30").Total = 0
                End If
            Else
                ' For finiquito keys other than F09, the aguinaldo is accrued daily from the
                ' window start to FechaBaja, less counted absences.
                If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                    Dim dtFechaBaja As Date
                    ' The aguinaldo window starts on 1 January of the termination year.
                    dtFechaBaja = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    Dim dtFechaIngreso As Date = mFINIQUITO.FechaIngreso
                    ' A worker hired during the termination year accrues from FechaIngreso instead
                    ' of 1 January.
                    If dtFechaIngreso >= dtFechaBaja Then
                        dtFechaBaja = dtFechaIngreso
                    End If

                    ' Only absences of types F, P, X and S inside the window reduce the days. With
                    ' no absence table the count stays 0.
                    Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos
                    Dim strFiltro As String
                    Dim rowAuxiliares() As DataRow
                    Dim intTotalDiasAusentismo As Integer
                    If Not dtAusentismos Is Nothing Then
                        strFiltro = "(fecha_ausentismo>=#" + Format(dtFechaBaja, "MM/dd/yyyy") + "#)" + " AND " +
                                    "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#)" + " AND " +
                                    "(tipo_ausentismo IN ('F','P','X','S'))"
                        rowAuxiliares = dtAusentismos.Select(strFiltro)
                        intTotalDiasAusentismo = rowAuxiliares.Length
                    End If

                    Dim Dias As Integer
                    Dim DiasCalculoProporcional As Integer
                    Dim AgPorDia As Double
                    Dim DiasAguinaldo As Double
                    Dim Aguinaldo As Double

                    ' Example: a window from 1 January to 30 June in a non-leap year gives 180 + 1
                    ' = 181 days. Two absences leave 179. With PrestacionAguinaldo 15 this is 15 /
                    ' 365 × 179 = 7.356 days, or 2942.47 at 400.
                    Dias = DateDiff(DateInterval.Day, dtFechaBaja, mFINIQUITO.FechaBaja) + 1
                    'ajuste 02/01/2017
                    Dias = Dias - intTotalDiasAusentismo
                    AgPorDia = TRABAJADOR.PrestacionAguinaldo / 365
                    DiasCalculoProporcional = Dias
                    DiasAguinaldo = AgPorDia * DiasCalculoProporcional
                    Aguinaldo = DiasAguinaldo * TRABAJADOR.SueldoDiario

                    ' Cap3 keeps the counted days and Cap1 the aguinaldo days, so the amount can
                    ' be traced back from them.
                    CONCEPTOS.item("30").Cap3 = Dias
                    CONCEPTOS.item("30").Cap1 = AgPorDia * DiasCalculoProporcional
                    CONCEPTOS.item("30").Total = Aguinaldo
                Else
                    ' F09 pays AGUINALDO_DIF days from the factor table by whole years of service,
                    ' rounded as in 20A. DiasAguinaldoFact is an Integer, so a fractional factor
                    ' becomes whole days.
                    If mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim DiasDif As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasDif = Math.Round(DiasDif / 365, 0)
                        DiasDif = Math.Truncate(DiasDif)
                        DiasDif = IIf(DiasDif <= 0, 1, DiasDif)

                        Dim DiasAguinaldoFact As Integer = 0
                        Dim dtFactoresDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasDif)
                        If Not dtFactoresDif Is Nothing AndAlso dtFactoresDif.Rows.Count > 0 Then
                            Dim rowFactoresDif As DataRow = dtFactoresDif.Rows(0)
                            DiasAguinaldoFact = IIf(Not IsDBNull(rowFactoresDif("AGUINALDO_DIF")), rowFactoresDif("AGUINALDO_DIF"), 0)
                        End If
                        CONCEPTOS.item("30").Cap1 = DiasAguinaldoFact
                        CONCEPTOS.item("30").Total = DiasAguinaldoFact * TRABAJADOR.SueldoDiario
                    End If
                End If
            End If


            'Exento Anual
            Dim ConExenAgui As Double
            ' The yearly limit is 30 days of UMA or of minimum wage, selected by the concept's
            ' Exento_UMA flag. The exempt amount already taken this year is subtracted, and the
            ' result is floored at 0.
            ConExenAgui = IIf(CONCEPTOS.item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ConExenAgui = ConExenAgui - mANUALES.item("EX30").AcumuladoAnual
            ConExenAgui = IIf(ConExenAgui < 0, 0, ConExenAgui)

            ' Example: a base of 100 gives 3000; 1000 already exempt leaves 2000. A Total of
            ' 2942.47 then splits into Exento 2000 and Gravado 942.47. When no limit remains,
            ' everything is Gravado.
            If CONCEPTOS.item("30").Total > ConExenAgui And ConExenAgui > 0 Then
                CONCEPTOS.item("EX30").Total = ConExenAgui
                CONCEPTOS.item("30").Exento = ConExenAgui
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            ElseIf CONCEPTOS.item("30").Total <= ConExenAgui And ConExenAgui > 0 Then
                CONCEPTOS.item("EX30").Total = CONCEPTOS.item("30").Total
                CONCEPTOS.item("30").Exento = CONCEPTOS.item("30").Total
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            ElseIf ConExenAgui = 0 Then
                CONCEPTOS.item("EX30").Total = 0
                CONCEPTOS.item("30").Exento = 0
                CONCEPTOS.item("30").Gravado = CONCEPTOS.item("30").Total - CONCEPTOS.item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32 from captured values or from the indemnity figures on the finiquito. Key
    ''' F05 uses Cap3 as the daily rate instead of SueldoDiario. No exempt split is made here;
    ''' c_EXENTOS_INDEMNIZACION_ runs later in the sequence.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.item("32")
            ' Captures are honoured only when the key is not F05. Cap1 counts as days; Cap2 or
            ' Cap3 counts as an amount, checked in that order.
            If CONCEPTO.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' The first nonzero source wins: AntiguedadMonto, then IndemnizacionMeses × 30,
                ' then IndeminizacionDias, then AntiguedadDias. Example: 3 months gives Cap1 = 90
                ' and Total 36000 at 400. If all four are 0, Total is left unchanged.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' F05 lands here even when 32 is captured. The same priority applies, but Cap3
                    ' supplies the daily rate and the divisor for Cap1.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A as a year-based indemnity, fully taxable. It is recalculated only for
    ''' finiquito key F03 or for a worker Antiguedad of 15 or more.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Aplica UMA o SMLV
            '02-02-2015
            Dim TopeExento As Double = IIf(mCONCEPTOS.item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasIndemnizacion As Double

            ' The captured Cap1 becomes the factor and Cap2 the Total. Both are still overwritten
            ' below when the F03 or Antiguedad condition holds.
            If mCONCEPTOS.item("32A").Capturado = True Then
                DiasIndemnizacion = mCONCEPTOS.item("32A").Cap1
                mCONCEPTOS.item("32A").Total = mCONCEPTOS.item("32A").Cap2
            Else
                DiasIndemnizacion = mFINIQUITO.AntiguedadDias

                ' Years of service are rounded up once the fraction reaches 0.49; otherwise the
                ' unrounded fraction is kept. Example: 2010 days gives 5.507, which becomes 6;
                ' 2000 days gives 5.479, which stays 5.479.
                DiasIndemnizacion = DiasIndemnizacion / 365
                If (DiasIndemnizacion - Math.Truncate(CDec(DiasIndemnizacion))) >= 0.49 Then
                    DiasIndemnizacion = Math.Truncate(CDec(DiasIndemnizacion)) + 1
                Else
                    DiasIndemnizacion = (mFINIQUITO.AntiguedadDias / 365)
                End If


            End If

            ' A factor of 0 or less leaves Total as computed or captured above.
            If DiasIndemnizacion > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.item("32A").Cap1
                End If

                ' When both F03 and Antiguedad >= 15 hold, the second block repeats the same
                ' formula with the same inputs. Example: factor 6 and Antiguedad 16 give Cap1 = 6
                ' × 5840 = 35040 and Total = SueldoDiario × 35040.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.item("32A").Cap1 = DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.item("32A").Cap1
                End If


            End If

            ' 32A is recorded as entirely taxable here; no exempt part is set by this method.
            mCONCEPTOS.item("32A").Exento = 0
            mCONCEPTOS.item("32A").Gravado = mCONCEPTOS.item("32A").Total - mCONCEPTOS.item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 32B is set only from a captured Cap1 amount. Otherwise its Total is left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("32B").Capturado = True Then
                CONCEPTOS.item("32B").Total = CONCEPTOS.item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 33 as days per year of service. The daily rate is limited to twice the UMA
    ''' or minimum-wage base, chosen by AplicaUma.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim TopeExento As Double = IIf(mCONCEPTOS.item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Antigue As Double

            ' Captured Cap1 counts as days at the limited rate. Example: SueldoDiario 400 with a
            ' base of 100 uses 200, so 12 days pay 2400. Cap2 is taken as an amount.
            If mCONCEPTOS.item("33").Capturado = True Then
                If mCONCEPTOS.item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > TopeExento * 2 Then
                        mCONCEPTOS.item("33").Total = mCONCEPTOS.item("33").Cap1 * (TopeExento * 2)
                    Else
                        mCONCEPTOS.item("33").Total = mCONCEPTOS.item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.item("33").Cap2 <> 0 Then
                    mCONCEPTOS.item("33").Total = mCONCEPTOS.item("33").Cap2
                Else
                    mCONCEPTOS.item("33").Total = 0
                End If
            Else

                ' Without captures, 33 is computed only for key F03 or a worker Antiguedad of 15
                ' or more. For anything else, Total keeps its prior value.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antigue = mFINIQUITO.Antiguedad

                    ' Years are rounded up at a fraction of 0.49 or more and truncated below it.
                    ' Example: 7.6 becomes 8 and 7.3 becomes 7.
                    If (Antigue - Math.Truncate(CDec(Antigue))) >= 0.49 Then
                        Antigue = Math.Truncate(CDec(Antigue)) + 1
                    Else
                        Antigue = Math.Truncate(CDec(Antigue))
                    End If

                    ' Example: a rate of 200, PrimaAntiguedad 12 and 8 years give 19200. Cap1
                    ' records PrimaAntiguedad, not the total days.
                    If mTRABAJADOR.SueldoDiario > TopeExento * 2 Then
                        mCONCEPTOS.item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.item("33").Total = (TopeExento * 2) * mFINIQUITO.PrimaAntiguedad * Antigue
                    Else
                        mCONCEPTOS.item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antigue
                    End If
                End If

                ' This repeats the F03 calculation with the same inputs, so meeting both
                ' conditions gives the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antigue = mFINIQUITO.Antiguedad
                    If (Antigue - Math.Truncate(CDec(Antigue))) >= 0.49 Then
                        Antigue = Math.Truncate(CDec(Antigue)) + 1
                    Else
                        Antigue = Math.Truncate(CDec(Antigue))
                    End If


                    If mTRABAJADOR.SueldoDiario > TopeExento * 2 Then
                        mCONCEPTOS.item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.item("33").Total = (TopeExento * 2) * mFINIQUITO.PrimaAntiguedad * Antigue
                    Else
                        mCONCEPTOS.item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antigue
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 40B from a captured Cap1 and adds its Total to PGR1 as fully taxable. Without a
    ''' capture, whatever Total is already held is what gets added.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS.item("40B").Capturado = True Then
                CONCEPTOS.item("40B").Total = CONCEPTOS.item("40B").Cap1
            End If

            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and overwrites 40B's Total, Exento and
            ' Gravado. PGR1 keeps the amount added here.
            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("40B").Total
            CONCEPTOS.item("40B").Exento = 0
            CONCEPTOS.item("40B").Gravado = CONCEPTOS.item("40B").Total - CONCEPTOS.item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 41A from captures, with Cap2 preferred over Cap1. The result is copied into 53E
    ''' and added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS.item("41A").Capturado = True Then
                If CONCEPTOS.item("41A").Cap2 <> 0 Then
                    CONCEPTOS.item("41A").Total = CONCEPTOS.item("41A").Cap2
                Else
                    CONCEPTOS.item("41A").Total = CONCEPTOS.item("41A").Cap1
                End If


                ' 53E mirrors 41A only when 41A is captured. Otherwise 53E is left untouched.
                CONCEPTOS.item("53E").Total = CONCEPTOS.item("41A").Total

            End If

            ' This addition runs even when 41A is not captured, using whatever Total it already
            ' holds.
            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("41A").Total
            CONCEPTOS.item("41A").Exento = 0
            CONCEPTOS.item("41A").Gravado = CONCEPTOS.item("41A").Total - CONCEPTOS.item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 41C as Cap1 days at SueldoDiario, mirrors the amount into 40B, and adds 41C to
    ''' PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS.item("41C").Capturado = True Then
                CONCEPTOS.item("41C").Total = CONCEPTOS.item("41C").Cap1 * TRABAJADOR.SueldoDiario
                ' 40B takes the 41C amount as fully taxable, replacing what
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ set earlier.
                CONCEPTOS.item("40B").Total = CONCEPTOS.item("41C").Total 'Suma Total
                CONCEPTOS.item("40B").Exento = 0
                CONCEPTOS.item("40B").Gravado = CONCEPTOS.item("40B").Total - CONCEPTOS.item("40B").Exento

            End If

            ' Only 41C's Total is added here. The mirrored 40B amount is not added to PGR1 a
            ' second time.
            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("41C").Total
            CONCEPTOS.item("41C").Exento = 0
            CONCEPTOS.item("41C").Gravado = CONCEPTOS.item("41C").Total - CONCEPTOS.item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 44 from captures or from the worker's saldo 54 plus the current 42 amount.
    ''' It is fully exempt, and EX44 is set to that exempt amount.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.item("44")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

                ' A captured amount is entirely exempt. EX44 is assigned, not accumulated, so this
                ' method must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44.
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS.item("EX44").Total = CONCEPTO.Exento
            Else
                ' Without a 54 saldo, Total and Exento are not reset before 42 is added. Any
                ' values they already hold are carried into the sum.
                If mSALDOS.item("54") IsNot Nothing Then

                    CONCEPTO.Total = mSALDOS.item("54").Saldo
                    CONCEPTO.Exento = mSALDOS.item("54").Saldo
                End If
                ' Example: a saldo of 5000 and a 42 amount of 200 give Total = Exento = EX44 =
                ' 5200.
                CONCEPTO.Total += mCONCEPTOS.item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.item("42").Total
                mCONCEPTOS.item("EX44").Total = CONCEPTO.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 44A from captures or from saldo 54A plus the current 42 amount. It is fully
    ''' exempt and adds to EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            CONCEPTO = mCONCEPTOS.item("44A")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

                CONCEPTO.Exento = CONCEPTO.Total
                ' EX44 is accumulated here, so after both methods it equals 44's exempt part plus
                ' 44A's.
                mCONCEPTOS.item("EX44").Total += CONCEPTO.Exento
            Else
                If mSALDOS.item("54A") IsNot Nothing Then

                    CONCEPTO.Total = mSALDOS.item("54A").Saldo
                    CONCEPTO.Exento = mSALDOS.item("54A").Saldo

                End If
                CONCEPTO.Total += mCONCEPTOS.item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.item("42").Total
                mCONCEPTOS.item("EX44").Total += CONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 45 from payroll days and the rate for the worker type. It mirrors the
    ''' amount into 49, where it is split against an exempt limit of one UMA or minimum-wage day per
    ''' counted day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mdblDiasVales As Integer
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim AsistenciaD As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            AsistenciaD += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            ' The day count prefers DNOM whenever it is nonzero and falls back to DVIG. When both
            ' are 0 it stays 0.
            If CONCEPTOS.item("DVIG").Total <> 0 And CONCEPTOS.item("DNOM").Total = 0 Then
                mdblDiasVales = CONCEPTOS.item("DVIG").Total
            ElseIf CONCEPTOS.item("DVIG").Total = 0 And CONCEPTOS.item("DNOM").Total <> 0 Then
                mdblDiasVales = CONCEPTOS.item("DNOM").Total
            ElseIf CONCEPTOS.item("DVIG").Total <> 0 And CONCEPTOS.item("DNOM").Total <> 0 Then
                mdblDiasVales = CONCEPTOS.item("DNOM").Total
            End If

            ' SEPD and DPEND days are added. mdblDiasVales is an Integer, so fractional totals
            ' become whole days.
            mdblDiasVales = mdblDiasVales + CONCEPTOS.item("SEPD").Total + CONCEPTOS.item("DPEND").Total

            ' Multiplying by 30 and dividing by 30 cancels out, so the limit is the daily base ×
            ' days. Example: a base of 100 and 17 days give 1700.
            Dim Exento As Double = IIf(CONCEPTOS.item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TopeExento As Double = Exento * 30

            TopeExento = TopeExento / 30 * mdblDiasVales

            Dim ValeDPDia As Double = 0
            CONCEPTOS.item("45").Total = ValeDPDia

            ' A captured Cap1 amount is treated as fully exempt, and the day-based limit is not
            ' applied to it.
            If CONCEPTOS.item("45").Capturado = True Then
                ValeDPDia = CONCEPTOS.item("45").Cap1
                CONCEPTOS.item("45").Total = ValeDPDia
                'Importe de Vales de Despensa
                CONCEPTOS.item("49").Total = CONCEPTOS.item("45").Total
                CONCEPTOS.item("EX49").Total = ValeDPDia
                CONCEPTOS.item("49").Exento = ValeDPDia
                CONCEPTOS.item("49").Gravado = CONCEPTOS.item("49").Total - CONCEPTOS.item("49").Exento
            Else
                Dim TasaAplica As Double
                ' A worker type starting with "S" uses ValesDespensaSp; every other type uses
                ' ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    TasaAplica = gPARAMS02.ValesDespensaSp
                Else
                    TasaAplica = gPARAMS02.ValesDespensaCp
                End If

                ValeDPDia = TRABAJADOR.SueldoDiario * mdblDiasVales * TasaAplica
                CONCEPTOS.item("45").Total = ValeDPDia

                Dim ValeEx As Double
                ' Example: 400 × 17 × 0.1 = 680, which is within 1700, so all 680 is exempt in 49.
                ' Any excess over the limit becomes Gravado.
                ValeEx = IIf((CONCEPTOS.item("45").Total <= TopeExento), CONCEPTOS.item("45").Total, TopeExento)
                'Importe de Vales de Despensa

                CONCEPTOS.item("49").Total = CONCEPTOS.item("45").Total
                CONCEPTOS.item("EX49").Total = ValeEx
                CONCEPTOS.item("49").Exento = ValeEx
                CONCEPTOS.item("49").Gravado = CONCEPTOS.item("49").Total - CONCEPTOS.item("49").Exento

            End If


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as a fully taxable monthly amount prorated by days. It is added to PGR1
    ''' and remains 0 unless captured.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO

            CONCEPTOS.item("45A").Total = 0

            ' The kardex is loaded on the worker object before its data is read in this
            ' calculation.
            TRABAJADOR.LoadKardexBasico()
            '09/05/2017
            Dim dblDiasMes As Double = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))


            Dim Madre As Double
            Dim Sequesta As Double
            Dim DiasTotal As Double
            ' Paid days are DVIG + DVAC + SEPD + DPEND + DIASO minus DAUS. This relies on DVAC and
            ' the day concepts already being computed.
            Madre = CONCEPTOS.item("DVIG").Total + CONCEPTOS.item("DVAC").Total + CONCEPTOS.item("SEPD").Total + CONCEPTOS.item("DPEND").Total
            Madre = Madre - CONCEPTOS.item("DAUS").Total
            Madre = Madre + CONCEPTOS.item("DIASO").Total

            Sequesta = ANUALES.item("DVIG").AcumuladoMensual + ANUALES.item("DVAC").AcumuladoMensual + ANUALES.item("SEPD").AcumuladoMensual + ANUALES.item("DPEND").AcumuladoMensual - ANUALES.item("DAUS").AcumuladoMensual + ANUALES.item("DIASO").AcumuladoMensual
            DiasTotal = Madre + Sequesta
            Dim Exento As Double = IIf(CONCEPTOS.item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TopeExento As Double = Exento * 30

            ' The limit is 30 days of the base, rounded to whole units. Example: a base of 100.5
            ' gives 3015.
            TopeExento = Math.Round(TopeExento, 0)


            If CONCEPTOS.item("45A").Capturado = True Then
                ' A captured Cap2 is used as the amount with no proration and no limit.
                If CONCEPTOS.item("45A").Cap2 <> 0 Then
                    CONCEPTOS.item("45A").Total = CONCEPTOS.item("45A").Cap2
                Else

                    ' Category "C" prorates over a fixed 30 days, while other categories use the
                    ' calendar month. Example: Cap1 1200, 10 paid days and a 28-day month give
                    ' 428.57.
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS.item("45A").Total = CONCEPTOS.item("45A").Cap1 / 30 * Madre
                    Else
                        CONCEPTOS.item("45A").Total = CONCEPTOS.item("45A").Cap1 / dblDiasMes * Madre
                    End If

                    If CONCEPTOS.item("45A").Total > TopeExento Then
                        CONCEPTOS.item("45A").Total = TopeExento
                    End If

                End If
            Else

            End If

            ' 45A is fully taxable, so all of it goes into PGR1.
            CONCEPTOS.item("PGR1").Total += CONCEPTOS.item("45A").Total
            CONCEPTOS.item("45A").Exento = 0
            CONCEPTOS.item("45A").Gravado = CONCEPTOS.item("45A").Total - CONCEPTOS.item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Sets concept 49Y from captures, checked in order Cap1, Cap2, Cap3. Without a capture it uses
    ''' saldo 64 when one exists.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTO = mCONCEPTOS.item("49Y")
            CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' When neither a capture nor saldo 64 exists, Total keeps its prior value.
                If mSALDOS.item("64") IsNot Nothing Then
                    CONCEPTO.Total = mSALDOS.item("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 49Z only from captures, checked in order Cap1, Cap2, Cap3. Without a capture
    ''' its Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTO = mCONCEPTOS.item("49Z")
            CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado = True Then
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

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hands the ISR calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the
    ''' finiquito's AplicaPagoSubs flag. It is Overridable so a derived calculation can replace it.
    ''' It runs after the taxable totals have been built.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets deduction 53 from a captured Cap1, or otherwise mirrors concept 45. This depends on
    ''' p_45_ValesDespensa_FIN having run earlier.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.item("53").Capturado = True Then
                CONCEPTOS.item("53").Total = CONCEPTOS.item("53").Cap1
            Else
                ' A negative 45 amount becomes a deduction of 0 instead of a negative deduction.
                If CONCEPTOS.item("45").Total < 0 Then
                    CONCEPTOS.item("53").Total = 0
                Else
                    CONCEPTOS.item("53").Total = CONCEPTOS.item("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 54B from captures, or from both saldos plus the current 42 amount net of
    ''' what was already deducted this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim AcumuladoAnual As Double = mANUALES.item("54B").AcumuladoAnual

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS.item("54B")
            CONCEPTOS = mCONCEPTOS

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                If mSALDOS.item("54") IsNot Nothing Then
                    ' Example: saldo 54 of 5000, saldo 54A of 5000 and 42 of 200 give 10400. With
                    ' 400 already accumulated in the year, Total = 10000. The 42 amount counts
                    ' twice, once for each saldo.
                    mCONCEPTO.Total = mSALDOS.item("54").Saldo + mSALDOS.item("54A").Saldo + CONCEPTOS.item("42").Total * 2 - AcumuladoAnual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes deduction 58 from a capture, or by company and category rules when DVIG days exist.
    ''' Total is cleared first, so an unmatched case ends at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim VMaxi As Double = IIf(CONCEPTOS.item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            CONCEPTOS.item("58").Total = 0

            If CONCEPTOS.item("58").Capturado = True Then
                CONCEPTOS.item("58").Total = CONCEPTOS.item("58").Cap1
            Else
                If CONCEPTOS.item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or in VB. The test is therefore (category S, a
                    ' nonzero CuotaSindicalMonto and a company outside the listed ones) or
                    ' (company "005" with a branch other than "005").
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009" Or TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005" Then
                        'modificacion 23/08/2016
                        CONCEPTOS.item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If TRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company "003" pays 3% of the daily wage per DNOM day. Example:
                                ' 400 × 0.03 × 15 = 180.
                                CONCEPTOS.item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * CONCEPTOS.item("DNOM").Total
                            End If

                            ' For company "009", twice CuotaSindicalMonto is charged, less the
                            ' monthly amount already accumulated for 58A.
                            If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.item("DNOM").Total > 0 Then
                                '03/06/2017


                                CONCEPTOS.item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - ANUALES.item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" and "012" with category S and at least one DNOM day, sets deduction 58A
    ''' from a capture or as a monthly top-up.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.item("DNOM").Total >= 1 Then
                    If CONCEPTOS.item("58A").Capturado = True Then
                        CONCEPTOS.item("58A").Total = CONCEPTOS.item("58A").Cap1
                    Else
                        ' The top-up brings the monthly accumulation up to 69. Example: 40 already
                        ' accumulated gives 29. At 69 or more, Total is left as it was.
                        If ANUALES.item("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS.item("58A").Total = 69 - ANUALES.item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For companies "009" and "012" with category S and at least one DNOM day, sets deduction 58B
    ''' from a capture or as a monthly top-up to 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.item("DNOM").Total >= 1 Then
                    If CONCEPTOS.item("58B").Capturado = True Then
                        CONCEPTOS.item("58B").Total = CONCEPTOS.item("58B").Cap1
                    Else
                        ' Example: 3 already accumulated this month gives 2. At 5 or more, Total
                        ' is left unchanged.
                        If ANUALES.item("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS.item("58B").Total = 5 - ANUALES.item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 66 only when deduction 56 has an amount; otherwise it is forced to 0.
    ''' ProcesarCalculoFiniquito calls this only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Deduction 56 must already be computed. With a 56 Total of 0, this step clears 66
            ' even if 66 was captured.
            If CONCEPTOS.item("56").Total <> 0 Then

                If CONCEPTOS.item("66").Capturado = True Then
                    If CONCEPTOS.item("66").Cap1 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap1
                    ElseIf CONCEPTOS.item("66").Cap2 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap2
                    ElseIf CONCEPTOS.item("66").Cap3 <> 0 Then
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap3
                    Else
                        ' With all three captures at 0, this assigns Cap1, which is 0.
                        CONCEPTOS.item("66").Total = CONCEPTOS.item("66").Cap1
                    End If
                Else
                    ' The amount tops up the bimonthly accumulation to PolizaSeguroInfonavit.
                    ' Example: a policy of 15 with 10 already accumulated gives 5. At or above the
                    ' policy amount the Total is 0.
                    If ANUALES.item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.item("66").Total = 0
                    End If

                End If

            Else
                CONCEPTOS.item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 99 only from a captured Cap1. Otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If CONCEPTOS.item("99").Capturado = True Then
                CONCEPTOS.item("99").Total = CONCEPTOS.item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts incapacity absence days (type 'I') into DINCAP within the period or cut-off window.
    ''' It is Overridable, and a captured Cap1 replaces the count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim cna As String
            Dim raux() As DataRow
            Dim DiasInca As Integer = 0
            Dim Sent As Integer = 0
            '07/06/2017
            Dim DiasIncapacidadEGFIN_Aux As Integer = 0

            If CONCEPTOS.item("DINCAP").Capturado = True Then
                CONCEPTOS.item("DINCAP").Total = CONCEPTOS.item("DINCAP").Cap1
            Else
                Dim FechaIni As Date
                Dim FechaFin As Date
                ' TipoCorteIncapacidades "A" selects the cut-off dates; any other value selects
                ' the period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaIni = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaIni = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If

                ' A last movement inside the window moves the start to that date, so days before
                ' it are not counted.
                If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                    FechaIni = TRABAJADOR.FechaUltimoMov
                End If

                Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos
                Dim strFiltro As String

                Dim rowAuxiliares() As DataRow
                If Not dtAusentismos Is Nothing Then
                    ' The dates are formatted as MM/dd/yyyy inside # delimiters for the DataTable
                    ' filter expression. Without an absence table the count stays 0.
                    strFiltro = "(fecha_ausentismo>=#" + Format(FechaIni, "MM/dd/yyyy") + "#)" + " AND " +
                                "(fecha_ausentismo<=#" + Format(FechaFin, "MM/dd/yyyy") + "#)" + " AND " +
                                "(tipo_ausentismo IN ('I'))"
                    rowAuxiliares = dtAusentismos.Select(strFiltro)
                    Sent = rowAuxiliares.Length
                End If

                CONCEPTOS.item("DINCAP").Total = Sent
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts unjustified absence days into DIASF from the global gdtFALTAS table, but only when
    ''' PagoVigencia is "NO". In any other case an uncaptured DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            Dim auxirut As String
            Dim auxirow() As DataRow
            If CONCEPTOS.item("DIASF").Capturado = True Then
                CONCEPTOS.item("DIASF").Total = CONCEPTOS.item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaIni As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaIni = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        FechaIni = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        FechaIni = TRABAJADOR.FechaUltimoMov
                    End If

                    ' gdtFALTAS is filtered only by the worker key in column cve146. Quotes are
                    ' doubled so that the key cannot end the literal early.
                    auxirut = "(cve146='" & TRABAJADOR.Clave.Trim().Replace("'", "''") & "')"

                    auxirow = gdtFALTAS.Select(auxirut)
                    Faltas = auxirow.Length

                    ' Payroll type "1" is limited to 6 days. Example: 8 matching rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And Faltas > 6 Then
                        Faltas = 6
                    End If

                    CONCEPTOS.item("DIASF").Cap1 = Faltas
                    CONCEPTOS.item("DIASF").Total = Faltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as days worked minus vacation days (DVAC), floored at 0. DVAC must already
    ''' hold its value.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasConNomina As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 is used even without the Capturado flag.
            If CONCEPTOS.item("DVIG").Cap1 <> 0 Or CONCEPTOS.item("DVIG").Capturado = True Then
                CONCEPTOS.item("DVIG").Total = CONCEPTOS.item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    ' With PagoConfianza, at month end a worker type other than "SA" is limited to
                    ' 15 days when the period has at least 15 days and more than 15 were worked.
                    ' Example: 16 worked with 3 vacation days gives 12.
                    If TRABAJADOR.TipoTrabajador.Trim() <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.item("DVIG").Total = 15 - CONCEPTOS.item("DVAC").Total
                        Else
                            CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                        End If
                    Else
                        CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                    End If
                Else
                    CONCEPTOS.item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.item("DVAC").Total
                End If
            End If

            ' A DVAC larger than the days worked would make this negative, so the value is clamped
            ' to 0.
            If CONCEPTOS.item("DVIG").Total < 0 Then
                CONCEPTOS.item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE inside the period's cut-off window into
    ''' DAUS, and subtracts them from DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '09/05/2017
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mdtAusentismos As DataTable
            Dim mFiltro As String
            Dim mRowAusentismo() As DataRow
            Dim ACCIDENTE As Integer
            Dim mes As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim ano As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString)

            If mes = 0 Then
                mes = 12
                ano = ano - 1
            End If

            Dim FechaCorteAnterior As Date = CDate("23/" & mes & "/" & ano)
            Dim FechaCorteActual As Date = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)

            mdtAusentismos = TRABAJADOR.GetAusentismos()
            If Not mdtAusentismos Is Nothing Then
                ' The filter uses FechaCorteInicial and FechaCorteFinal. Without an absence table
                ' the count stays 0.
                mFiltro = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#)" + " AND " +
                                        "(fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#)" + " AND " +
                                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                mRowAusentismo = mdtAusentismos.Select(mFiltro)
                ACCIDENTE = mRowAusentismo.Length
            End If

            CONCEPTOS.item("DAUS").Total = 0
            CONCEPTOS.item("DAUS").Total = ACCIDENTE
            ' DVIG must already be computed, and each call subtracts the count again, so running
            ' this step twice lowers DVIG twice. The result is floored at 0.
            CONCEPTOS.item("DVIG").Total = CONCEPTOS.item("DVIG").Total - CONCEPTOS.item("DAUS").Total

            If CONCEPTOS.item("DVIG").Total < 0 Then
                CONCEPTOS.item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU rounded to whole units. The rounding difference goes to REDO
    ''' and is added into DEDU, so PERC minus DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS.item("TOTA").Total = CONCEPTOS.item("PERC").Total - CONCEPTOS.item("DEDU").Total
            ' Math.Round with 0 decimals rounds halves to the even neighbour. Example: 4000.50
            ' becomes 4000 and 4001.50 becomes 4002.
            Dim TOTANT As Double = Math.Round(CONCEPTOS.item("TOTA").Total, 0)
            Dim REDO As Double = CONCEPTOS.item("TOTA").Total - TOTANT
            REDO = Math.Round(REDO, 2)
            CONCEPTOS.item("REDO").Total = REDO
            CONCEPTOS.item("TOTA").Total = TOTANT
            ' Example: PERC 5000.60 and DEDU 1000 give 4000.60, which rounds to 4001. REDO = -0.40
            ' and DEDU becomes 999.60.
            CONCEPTOS.item("DEDU").Total = CONCEPTOS.item("DEDU").Total + CONCEPTOS.item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exempt split of the indemnity concepts to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' It runs after 32, 32A, 32B and 33 have been computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole finiquito calculation on the given collections in dependency order.
    ''' LiqPrestamos is passed on only to fnAplicaSaldoSyDeducciones, and mFINIQUITO supplies the
    ''' AplicaPagoSubs flag for ISR.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try


            ' Day counts come first, because every perception and deduction below reads them. DVAC
            ' is computed before DVIG because days worked subtract vacation days.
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

            ' The seventh-day count is computed only for SEMANAL periods whose payroll type is not
            ' "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' Perceptions follow in concept order. Those that add to PGR1 accumulate into it as
            ' they run.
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
            ' Concept 10 runs before 10C, and both run before the taxable totals are built further
            ' down.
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
            ' 20A must run before 21 because it fills DVAC and may seed concept 21 as captured,
            ' which decides the branch p_21_PRIMA_VACACIONAL_FIN_ takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' mANUALES is passed as the annual collection for the vacation premium.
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

            ' The indemnity exemptions are applied only after every indemnity concept has its
            ' Total.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 41C runs after 40B and overwrites 40B's values, so keep this order when changing
            ' either step.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 42 is computed before 45 and the savings concepts, which read its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Percepción totals, exempt totals and PGR1 are rebuilt only after every perception
            ' has run, so ISR sees the final taxable base.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Saldos and deductions, including loan settlement when LiqPrestamos is True, are
            ' applied before ISR.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag comes from the finiquito record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The 56 deduction runs only when there are worked days. Since 66 depends on 56, both
            ' are guarded by the same DVIG test.
            If mCONCEPTOS.item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are recalculated at the end, so they include the deductions and
            ' adjustments made after the first PERC pass.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
