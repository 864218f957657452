' Computes one worker's settlement. ProcesarCalculoFiniquito runs a fixed sequence against one
' concept collection keyed by code: day counters, then perception formulas, then the indemnity
' exemption split, totals, tax and deductions. The methods pass results to each other only through
' that collection, so the order of calls is part of the logic. Day counts such as DVIG and DAUS
' feed later amounts. p_20A seeds concept 21 before p_21 picks its route. PGR1 must be accumulated
' before d_51 reads it. A set Capturado flag generally replaces a computed value with a captured
' Cap1, Cap2 or Cap3 value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement formulas layered on CLS_GALMETOR. Each method reads and writes entries of the
''' shared concept collection by code. Total is the amount, and Exento and Gravado are its exempt
''' and taxed parts. EX* entries collect exempt amounts, while PGR1, PGR2 and PGR3 collect taxed
''' amounts. Every method in this class catches its own exceptions and shows a message box, so a
''' failing concept does not stop ProcesarCalculoFiniquito; later steps run on whatever values were
''' left.
''' </summary>
Public Class CLS_GALMETOR_fin

    Inherits CLS_GALMETOR

    Dim OPERACION As String

#Region "PERCEPCIONES FINIQUITO"
    ''' <summary>
    ''' Overtime. Concepts 10, 17 and 18 are split into exempt and taxed parts against one shared
    ''' exempt cap of minimum wage * 5 * Multiplo10, used up in the order 10, 17, 18. Concept 11 is
    ''' fully taxed. Taxed parts are added to PGR1. Exempt parts land in EX10, EX17 and EX18, which
    ''' are then added to EXEN.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO

            '============================================
            '10 HORAS EXTRAS DOBLES
            '============================================
            mCONCEPTOS0("10").Total = 0
            ' Concepts 10, 11 and EX10 start from zero, so a second run on the same collection
            ' does not carry old amounts. Concepts 17, 18, EX17 and EX18 are not reset here. An
            ' uncaptured 17 or 18 therefore keeps whatever Total it already had, and EX17 and EX18
            ' still reach EXEN at the end of the method.
            mCONCEPTOS0("11").Total = 0
            mCONCEPTOS0("EX10").Total = 0
            Dim Multiplo10 As Integer
            ' Multiplo10 is 1 when concept 10's Cap1 is below 9 and 2 otherwise. It scales the
            ' exempt cap shared by concepts 10, 17 and 18. With a minimum wage of 100, Cap1 = 6
            ' gives a cap of 100 * 5 * 1 = 500, and Cap1 = 10 gives 1000.
            Multiplo10 = IIf(mCONCEPTOS0("10").Cap1 < 9, 1, 2)
            If mCONCEPTOS0("10").Capturado Then
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                Dim ExentoHorasExtras As Double
                ExentoHorasExtras = SalarioMinimo * 5 * Multiplo10

                If mCONCEPTOS0("10").Cap1 <> 0 Then
                    ' Cap1 is treated as hours: the daily wage over 8 is the hourly rate, which is
                    ' then doubled. SueldoDiario 400 and Cap1 3 give 400 / 8 * 2 * 3 = 300. When
                    ' Cap1 is 0, the captured amount in Cap2 becomes the Total.
                    mCONCEPTOS0("10").Total = mTRABAJADOR0.SueldoDiario / 8 * 2 * mCONCEPTOS0("10").Cap1
                Else
                    mCONCEPTOS0("10").Total = mCONCEPTOS0("10").Cap2
                End If
                ' At or below the minimum wage the whole amount is exempt, Gravado ends at 0 and
                ' nothing is added to PGR1.
                If mTRABAJADOR0.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOS0("EX10").Total = mCONCEPTOS0("10").Total
                    mCONCEPTOS0("10").Exento = mCONCEPTOS0("10").Total
                    mCONCEPTOS0("10").Gravado = mCONCEPTOS0("10").Total - mCONCEPTOS0("10").Exento
                Else
                    ' Sueldo total es mayor al minimo.
                    If mCONCEPTOS0("10").Total / 2 <= ExentoHorasExtras Then
                        ' Half the amount is exempt while that half still fits under the cap. With
                        ' a Total of 300 and a cap of 500, 150 goes to EX10 and Exento, and the
                        ' other 150 is added to PGR1 and becomes Gravado.
                        mCONCEPTOS0("EX10").Total = mCONCEPTOS0("10").Total / 2
                        mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("10").Total / 2
                        mCONCEPTOS0("10").Exento = mCONCEPTOS0("10").Total / 2
                        mCONCEPTOS0("10").Gravado = mCONCEPTOS0("10").Total - mCONCEPTOS0("10").Exento
                    Else
                        ' Here half would exceed the cap, so the exempt part stops at the cap and
                        ' everything above it is taxed. With a Total of 1200 and a cap of 500,
                        ' half is 600, so Exento is 500 and 700 goes to PGR1.
                        mCONCEPTOS0("EX10").Total = ExentoHorasExtras
                        mCONCEPTOS0("PGR1").Total += (mCONCEPTOS0("10").Total - ExentoHorasExtras)
                        mCONCEPTOS0("10").Exento = ExentoHorasExtras
                        mCONCEPTOS0("10").Gravado = mCONCEPTOS0("10").Total - mCONCEPTOS0("10").Exento
                    End If
                End If
            End If
            ' Concept 11 uses the hourly rate tripled and has no exempt part. SueldoDiario 400 and
            ' Cap1 2 give 400 / 8 * 3 * 2 = 300, all added to PGR1. Unlike concept 10, there is no
            ' Cap2 fallback.
            If mCONCEPTOS0("11").Capturado Then
                '============================================
                '11 HORAS EXTRAS TRIPLES
                '============================================
                mCONCEPTOS0("11").Total = mTRABAJADOR0.SueldoDiario / 8 * 3 * mCONCEPTOS0("11").Cap1
                mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("11").Total
                mCONCEPTOS0("11").Exento = 0
                mCONCEPTOS0("11").Gravado = mCONCEPTOS0("11").Total - mCONCEPTOS0("11").Exento
            End If
            '============================================
            '17 HORAS EXTRAS DOBLES
            '============================================
            If mCONCEPTOS0("17").Capturado Then
                ' Concept 17 recomputes the same cap as concept 10, still scaled by concept 10's
                ' Multiplo10. Its rate is SueldoDiario itself times 2, with no division by 8. Cap2
                ' again serves as a captured amount when Cap1 is 0.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                Dim ExentoHorasExtras As Double = SalarioMinimo * 5 * Multiplo10
                If mCONCEPTOS0("17").Cap1 <> 0 Then
                    mCONCEPTOS0("17").Total = mTRABAJADOR0.SueldoDiario * 2 * mCONCEPTOS0("17").Cap1
                Else
                    mCONCEPTOS0("17").Total = mCONCEPTOS0("17").Cap2
                End If

                If mTRABAJADOR0.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOS0("EX17").Total = mCONCEPTOS0("17").Total
                    mCONCEPTOS0("17").Exento = mCONCEPTOS0("17").Total
                    mCONCEPTOS0("17").Gravado = mCONCEPTOS0("17").Total - mCONCEPTOS0("17").Exento
                Else
                    ' Sueldo total es mayor al minimo.
                    If mCONCEPTOS0("17").Total / 2 + mCONCEPTOS0("EX10").Total <= ExentoHorasExtras Then
                        ' The cap is shared, so what concept 10 already exempted (EX10) counts
                        ' against it. With a cap of 500 and EX10 of 150, a Total of 600 has a half
                        ' of 300. Since 300 + 150 fits, 300 is exempt and 300 is taxed.
                        mCONCEPTOS0("EX17").Total = mCONCEPTOS0("17").Total / 2
                        mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("17").Total / 2
                        mCONCEPTOS0("17").Exento = mCONCEPTOS0("17").Total / 2
                        mCONCEPTOS0("17").Gravado = mCONCEPTOS0("17").Total - mCONCEPTOS0("17").Exento
                    Else
                        ' Only the part of the cap left after EX10 is exempt. With a cap of 500,
                        ' EX10 of 150 and a Total of 800, half plus EX10 is 550, above 500. So
                        ' Exento is 350 and 450 goes to PGR1. In this branch the wage is above the
                        ' minimum, so EX10 itself came from the capped logic and the remaining
                        ' room is not negative.
                        mCONCEPTOS0("EX17").Total = ExentoHorasExtras - mCONCEPTOS0("EX10").Total
                        mCONCEPTOS0("PGR1").Total += (mCONCEPTOS0("17").Total - mCONCEPTOS0("EX17").Total)
                        mCONCEPTOS0("17").Exento = ExentoHorasExtras - mCONCEPTOS0("EX10").Total
                        mCONCEPTOS0("17").Gravado = mCONCEPTOS0("17").Total - mCONCEPTOS0("17").Exento
                    End If
                End If
            End If
            '============================================
            '18 HORAS EXTRAS TRIPLES
            '============================================
            If mCONCEPTOS0("18").Capturado Then
                ' Concept 18 follows the same steps as 17 and uses the same SueldoDiario * 2 *
                ' Cap1 formula for its Total. Its share of the cap is whatever EX10 and EX17 have
                ' not used.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                Dim ExentoHorasExtras As Double = SalarioMinimo * 5 * Multiplo10
                If mCONCEPTOS0("18").Cap1 <> 0 Then
                    mCONCEPTOS0("18").Total = mTRABAJADOR0.SueldoDiario * 2 * mCONCEPTOS0("18").Cap1
                Else
                    mCONCEPTOS0("18").Total = mCONCEPTOS0("18").Cap2
                End If
                If mTRABAJADOR0.SueldoDiario <= SalarioMinimo Then
                    mCONCEPTOS0("EX18").Total = mCONCEPTOS0("18").Total
                    mCONCEPTOS0("18").Exento = mCONCEPTOS0("18").Total
                    mCONCEPTOS0("18").Gravado = mCONCEPTOS0("18").Total - mCONCEPTOS0("18").Exento
                Else
                    ' Sueldo total es mayor al minimo.
                    If mCONCEPTOS0("18").Total / 2 + mCONCEPTOS0("EX10").Total + mCONCEPTOS0("EX17").Total <= ExentoHorasExtras Then
                        mCONCEPTOS0("EX18").Total = mCONCEPTOS0("18").Total / 2
                        mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("18").Total / 2
                        mCONCEPTOS0("18").Exento = mCONCEPTOS0("18").Total / 2
                        mCONCEPTOS0("18").Gravado = mCONCEPTOS0("18").Total - mCONCEPTOS0("18").Exento
                    Else
                        ' A cap of 500 with EX10 at 150 and EX17 at 200 leaves 150. A Total of
                        ' 1000 then gives Exento 150, and 850 is added to PGR1.
                        mCONCEPTOS0("EX18").Total = ExentoHorasExtras - mCONCEPTOS0("EX10").Total - mCONCEPTOS0("EX17").Total
                        mCONCEPTOS0("PGR1").Total += (mCONCEPTOS0("18").Total - mCONCEPTOS0("EX18").Total)
                        mCONCEPTOS0("18").Exento = ExentoHorasExtras - mCONCEPTOS0("EX10").Total - mCONCEPTOS0("EX17").Total
                        mCONCEPTOS0("18").Gravado = mCONCEPTOS0("18").Total - mCONCEPTOS0("18").Exento
                    End If
                End If
            End If
            ' EXEN is accumulated with +=, so it gathers exempt amounts from this method and from
            ' the other concepts that add to it later in the run.
            mCONCEPTOS0("EXEN").Total += mCONCEPTOS0("EX10").Total
            mCONCEPTOS0("EXEN").Total += mCONCEPTOS0("EX17").Total
            mCONCEPTOS0("EXEN").Total += mCONCEPTOS0("EX18").Total
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium, chosen by the first nonzero input. Cap3 is a captured amount. Cap2 is a
    ''' count multiplied by SueldoDiario and gPARAMS02.PrimaDominical. Cap1 is the same kind of
    ''' count but is subject to exclusion lists. The exempt limit is the minimum wage times the
    ''' count, and anything above it is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasTrabajados As Double

            DiasTrabajados = mCONCEPTOS0("DVIG").Total - mCONCEPTOS0("DAUS").Total
            ' Nothing is computed unless a capture field is nonzero or Capturado is set. In that
            ' case EX19 is still added to EXEN at the end of the method.
            If mCONCEPTOS0("19").Cap1 <> 0 Or _
                    mCONCEPTOS0("19").Cap2 <> 0 Or _
                    mCONCEPTOS0("19").Cap3 <> 0 Or _
                    mCONCEPTOS0("19").Capturado = True Then

                ' In the Cap3 route the exempt limit still uses Cap2 as the count. With Cap2 = 0
                ' the limit is 0, so a Cap3 of 500 is fully taxed: EX19 is 0 and PGR1 grows by
                ' 500.
                If mCONCEPTOS0("19").Cap3 <> 0 Then
                    mCONCEPTOS0("19").Total = mCONCEPTOS0("19").Cap3

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                    Dim Exento As Double = SalarioMinimo * mCONCEPTOS0("19").Cap2
                    If mCONCEPTOS0("19").Total > Exento Then
                        mCONCEPTOS0("EX19").Total = SalarioMinimo * mCONCEPTOS0("19").Cap2
                        mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("19").Total - (SalarioMinimo * mCONCEPTOS0("19").Cap2)
                        mCONCEPTOS0("19").Exento = SalarioMinimo * mCONCEPTOS0("19").Cap2
                        mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                    Else
                        mCONCEPTOS0("EX19").Total = mCONCEPTOS0("19").Total
                        mCONCEPTOS0("19").Exento = mCONCEPTOS0("19").Total
                        mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                    End If
                ElseIf mCONCEPTOS0("19").Cap2 <> 0 Then
                    ' Cap2 of 2, SueldoDiario 400 and PrimaDominical 0.25 give 200; with a minimum
                    ' wage of 100 the limit is also 200. The test is strictly greater than, so an
                    ' amount equal to the limit is entirely exempt.
                    mCONCEPTOS0("19").Total = mCONCEPTOS0("19").Cap2 * mTRABAJADOR0.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                    Dim Exento As Double = SalarioMinimo * mCONCEPTOS0("19").Cap2
                    If mCONCEPTOS0("19").Total > Exento Then
                        mCONCEPTOS0("EX19").Total = SalarioMinimo * mCONCEPTOS0("19").Cap2
                        mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("19").Total - (SalarioMinimo * mCONCEPTOS0("19").Cap2)
                        mCONCEPTOS0("19").Exento = SalarioMinimo * mCONCEPTOS0("19").Cap2
                        mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                    Else
                        mCONCEPTOS0("EX19").Total = mCONCEPTOS0("19").Total
                        mCONCEPTOS0("19").Exento = mCONCEPTOS0("19").Total
                        mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                    End If
                ElseIf mCONCEPTOS0("19").Cap1 <> 0 Then

                    'Estructura de No pagar prima dominical
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR0.TipoTrabajador.Trim) Then
                        ' InStr returns the match position, and any nonzero position counts as
                        ' True. The worker is therefore excluded when the trimmed value appears
                        ' anywhere inside the parameter string, including as part of a longer
                        ' code. Exit Function leaves before the EXEN addition at the end of the
                        ' method, so on these paths EX19 is not added there.
                        Exit Function
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR0.ClaveDepartamento.Trim) Then
                        Exit Function
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR0.ClavePuesto.Trim) Then
                        Exit Function

                    ElseIf mTRABAJADOR0.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR0.Descanso2.Trim() = "DOMINGO" Then
                        Exit Function
                    Else
                        'Continua el flujo del programa
                        mCONCEPTOS0("19").Total = mCONCEPTOS0("19").Cap1 * mTRABAJADOR0.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                        Dim Exento As Double = SalarioMinimo * mCONCEPTOS0("19").Cap1
                        If mCONCEPTOS0("19").Total > Exento Then
                            mCONCEPTOS0("EX19").Total = SalarioMinimo * mCONCEPTOS0("19").Cap1
                            mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("19").Total - (SalarioMinimo * mCONCEPTOS0("19").Cap1)
                            mCONCEPTOS0("19").Exento = SalarioMinimo * mCONCEPTOS0("19").Cap1
                            mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                        Else
                            mCONCEPTOS0("EX19").Total = mCONCEPTOS0("19").Total
                            mCONCEPTOS0("19").Exento = mCONCEPTOS0("19").Total
                            mCONCEPTOS0("19").Gravado = mCONCEPTOS0("19").Total - mCONCEPTOS0("19").Exento
                        End If
                    End If

                End If
            End If
            mCONCEPTOS0("EXEN").Total += mCONCEPTOS0("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
    'vacaciones propoporcionales finiquito
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Proportional vacation pay (20A). A captured concept uses Cap1 as days times
        ' SueldoDiario, or Cap2 as an amount. Otherwise, non-F09 settlements prorate the yearly
        ' vacation days over the days since the last anniversary, and F09 looks up a day count by
        ' whole years of service. Afterward the day count in 20A's Cap1 is copied to DVACF and may
        ' seed concept 21.
        Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If mCONCEPTOS0("20A").Capturado = True Then
                If mCONCEPTOS0("20A").Cap1 <> 0 Then
                    mCONCEPTOS0("20A").Total = mCONCEPTOS0("20A").Cap1 * mTRABAJADOR0.SueldoDiario
                Else
                    mCONCEPTOS0("20A").Total = mCONCEPTOS0("20A").Cap2
                End If
                mCONCEPTOS0("20A").Exento = 0
                mCONCEPTOS0("20A").Gravado = mCONCEPTOS0("20A").Total - mCONCEPTOS0("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim ClaveFiniquitoFinal08 As Double = 0
                    Dim DiasProporcionales As Integer
                    ' The proration window starts at the anniversary returned for FechaIngreso. If
                    ' the leave date falls before that anniversary, the window moves back one year
                    ' so that it begins on or before FechaBaja.
                    Dim Fecha As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < Fecha Then
                        Fecha = DateAdd(DateInterval.Year, -1, Fecha)
                    End If
                    ' The +1 counts both ends of the window. For 100 days with
                    ' PrestacionVacaciones 12, the figure is 12 / 365 * 100 = 3.2877 days, and at
                    ' SueldoDiario 400 that is 1315.07. ClaveFiniquitoFinal08 is 0, so it adds
                    ' nothing to the day figure.
                    DiasProporcionales = DateDiff(DateInterval.Day, Fecha, mFINIQUITO.FechaBaja) + 1
                    Dim FactorProporcional As Double = mTRABAJADOR0.PrestacionVacaciones / 365
                    Dim DiasPropPorcentaje As Double
                    DiasPropPorcentaje = ((ClaveFiniquitoFinal08 + (FactorProporcional * DiasProporcionales)))

                    'Vacaciones 
                    Dim VACAFINIQUITO As Double = (DiasPropPorcentaje * mTRABAJADOR0.SueldoDiario)

                    'PVacaciones
                    Dim PVACVALOR As Double = (VACAFINIQUITO + mCONCEPTOS0("20A").Total) * (mTRABAJADOR0.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days, so DVACF and concept 21 receive
                    ' a day count rather than a captured value. Only this route adds the vacation
                    ' amount to PGR1; the F09 route and the captured route leave PGR1 as it was.
                    mCONCEPTOS0("20A").Cap1 = DiasPropPorcentaje
                    mCONCEPTOS0("20A").Total = VACAFINIQUITO
                    mCONCEPTOS0("PGR1").Total += VACAFINIQUITO
                    mCONCEPTOS0("20A").Exento = 0
                    mCONCEPTOS0("20A").Gravado = mCONCEPTOS0("20A").Total - mCONCEPTOS0("20A").Exento

                    ' Clearing concept 21 here makes the check at the end of the method treat it
                    ' as uncaptured. It is then reseeded with these days and marked captured. Any
                    ' Cap1 entered for 21 is replaced on this route.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim dias As Integer
                    dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' These are whole years of service for the table lookup. Integer division
                    ' drops the fraction: 547 days and 548 days both give 1.
                    dias = dias \ 365
                    dias = Decimal.Truncate(dias)
                    ' Less than a year still looks up year 1.
                    dias = IIf(dias <= 0, 1, dias)
                    Dim VACAFINIQUITO As Double = 0
                    ' The table is filtered by company, the two fixed codes and the year count.
                    ' The first row's VACACIONES_DIF is read as a day count, and a database null
                    ' becomes 0. If the table has no rows, Rows.Item(0) raises an exception and
                    ' the catch shows it, leaving 20A and concept 21 untouched.
                    Dim dtTempDIF As System.Data.DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                    If Not dtTempDIF Is Nothing Then
                        Dim dwFactor As DataRow = dtTempDIF.Rows.Item(0)
                        VACAFINIQUITO = IIf(Not IsDBNull(dwFactor("VACACIONES_DIF")), dwFactor("VACACIONES_DIF"), 0)
                    End If

                    ' Cap1 keeps the looked-up days and Total is days times SueldoDiario. When no
                    ' table comes back, the days stay 0 and so does the Total.
                    mCONCEPTOS0("20A").Cap1 = VACAFINIQUITO
                    mCONCEPTOS0("20A").Total = VACAFINIQUITO * mTRABAJADOR0.SueldoDiario
                    mCONCEPTOS0("20A").Exento = 0
                    mCONCEPTOS0("20A").Gravado = mCONCEPTOS0("20A").Total - mCONCEPTOS0("20A").Exento

                End If
            End If

            'Agregar Dias vacaciones
            mCONCEPTOS("DVACF").Total = mCONCEPTOS0("20A").Cap1

            'Agregamos los dias en prima vacacional
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                ' Seeding happens only when concept 21 has no Cap3, is not captured and has no
                ' Cap1. Afterward Capturado is True, which sends p_21_PRIMA_VACACIONAL_FIN_ down
                ' its captured route with these days.
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOS0("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21 dispatch. A captured 21 or a nonzero Cap3 goes to the captured calculation;
    ''' anything else goes to the proportional one. Both receive the current and annual collections
    ''' as passed in.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO0 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mCONCEPTOSANUALES0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                '============================================
                '21 PRIMA VACACIONAL
                '============================================
                If mCONCEPTOS0("21").Capturado Or _
                    mCONCEPTOS("21").Cap3 <> 0 Then
                    Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR0, mPERIODO0, mCONCEPTOS0, mCONCEPTOSANUALES0)
                Else
                    Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR0, mPERIODO0, mCONCEPTOS0, mCONCEPTOSANUALES0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus (30). When captured, Cap1 or Cap2 is taken as the amount. For
    ''' non-F09 settlements, the days run from the later of FechaIngreso and the first day of the
    ''' current year up to FechaBaja, less certain absences; they are multiplied by
    ''' PrestacionAguinaldo / 365 and SueldoDiario. F09 multiplies the table's AGUINALDO_DIF days by
    ''' SueldoDiario. Every route then splits the Total against a yearly exempt cap and sends the
    ''' excess to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            If mCONCEPTOS0("30").Capturado Then
                If mCONCEPTOS0("30").Cap1 <> 0 Then
                    mCONCEPTOS0("30").Total = mCONCEPTOS0("30").Cap1
                ElseIf mCONCEPTOS0("30").Cap2 <> 0 Then
                    mCONCEPTOS0("30").Total = mCONCEPTOS0("30").Cap2
                Else
                    mCONCEPTOS0("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year comes from the system clock, not from FechaBaja or the period. Day
                    ' and month are both 01, so the string converts to the same date whatever
                    ' day/month order the culture uses.
                    Dim Fecha0101 As Date = "01/01/" & Date.Now.Year.ToString
                    Dim Fecha15DIAS As Date
                    Dim DiasProporcionales As Integer
                    Dim PromedioDiasVacaciones As Integer
                    Dim CantidadAusentismo As Integer = 0
                    If mFINIQUITO.FechaIngreso >= Fecha0101 Then
                        Fecha15DIAS = mFINIQUITO.FechaIngreso
                    Else
                        Fecha15DIAS = Fecha0101
                    End If
                    Dim dtAusentimos As DataTable = mTRABAJADOR0.GetAusentismos
                    If Not dtAusentimos Is Nothing Then
                        ' DataTable filter expressions read #...# dates in month/day/year form,
                        ' which is why the MM/dd/yyyy format is used. Each matching row of type F,
                        ' P, X or S counts as one day removed from the proration.
                        Dim dtrowsausentimo() As DataRow = dtAusentimos.Select("(fecha_ausentismo>=#" & Format(Fecha15DIAS, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))")
                        CantidadAusentismo = dtrowsausentimo.Length
                    End If
                    ' Suppose the start and FechaBaja are 99 days apart with 4 counted absences:
                    ' that gives 99 - 4 + 1 = 96 days. PrestacionAguinaldo 15 then gives 15 / 365
                    ' * 96 = 3.945 days, and at SueldoDiario 400 the bonus is 1578.08. A FechaBaja
                    ' before the start date gives 0 days.
                    DiasProporcionales = DateDiff(DateInterval.Day, Fecha15DIAS, mFINIQUITO.FechaBaja)
                    DiasProporcionales = DiasProporcionales - CantidadAusentismo
                    If mFINIQUITO.FechaBaja >= Fecha15DIAS Then
                        DiasProporcionales = DiasProporcionales + 1
                    Else
                        DiasProporcionales = 0
                    End If
                    Dim FactorProporcional As Double = mTRABAJADOR0.PrestacionAguinaldo / 365
                    PromedioDiasVacaciones = DiasProporcionales
                    '======================================================
                    ' Se integra el factor para dias proporcionales
                    '======================================================
                    Dim AguinaldoProporcional As Double = FactorProporcional * PromedioDiasVacaciones * mTRABAJADOR0.SueldoDiario

                    ' Cap1 stores the fractional day count. PromedioDiasVacaciones is an Integer
                    ' copy of DiasProporcionales, so the underlying days are whole.
                    mCONCEPTOS0("30").Cap1 = FactorProporcional * (PromedioDiasVacaciones)
                    mCONCEPTOS0("30").Total = AguinaldoProporcional
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim dias As Integer
                    dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dias = dias \ 365
                    dias = Decimal.Truncate(dias)
                    dias = IIf(dias <= 0, 1, dias)
                    Dim PromedioDiasVacaciones As Integer = 0
                    Dim dtTempDIF As System.Data.DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias)
                    If Not dtTempDIF Is Nothing Then
                        Dim dwFactor As DataRow = dtTempDIF.Rows.Item(0)
                        ' PromedioDiasVacaciones is an Integer, so a fractional AGUINALDO_DIF is
                        ' rounded when assigned.
                        PromedioDiasVacaciones = IIf(Not IsDBNull(dwFactor("AGUINALDO_DIF")), dwFactor("AGUINALDO_DIF"), 0)
                    End If

                    mCONCEPTOS0("30").Cap1 = PromedioDiasVacaciones
                    mCONCEPTOS0("30").Total = PromedioDiasVacaciones * mTRABAJADOR0.SueldoDiario

                End If
            End If
            '============================================
            '30 Aguinaldo proporcional pagado a fisico
            '============================================
            Dim gMaxExentoAguinal As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The exempt cap is 30 minimum wages less what EX30 has already accumulated this year,
            ' and the next line keeps it from going below 0. A minimum of 100 gives 3000; with
            ' 1000 already exempt the cap is 2000. A Total of 2500 then splits into 2000 exempt
            ' and 500 added to PGR2.
            gMaxExentoAguinal = gMaxExentoAguinal - mANUALES("EX30").AcumuladoAnual
            gMaxExentoAguinal = IIf(gMaxExentoAguinal < 0, 0, gMaxExentoAguinal)
            If mCONCEPTOS0("30").Total > gMaxExentoAguinal Then
                mCONCEPTOS0("EX30").Total = gMaxExentoAguinal
                mCONCEPTOS0("PGR2").Total += (mCONCEPTOS0("30").Total - mCONCEPTOS0("EX30").Total)
                mCONCEPTOS0("30").Exento = gMaxExentoAguinal
                mCONCEPTOS0("30").Gravado = mCONCEPTOS0("30").Total - mCONCEPTOS0("30").Exento
            Else
                mCONCEPTOS0("EX30").Total = mCONCEPTOS0("30").Total
                ' Here the whole Total is exempt, so the PGR2 addition is 0.
                mCONCEPTOS0("PGR2").Total += (mCONCEPTOS0("30").Total - mCONCEPTOS0("EX30").Total)
                mCONCEPTOS0("30").Exento = mCONCEPTOS0("30").Total
                mCONCEPTOS0("30").Gravado = mCONCEPTOS0("30").Total - mCONCEPTOS0("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity (32). For settlement keys other than F05, a captured concept takes Cap1 days times
    ''' SueldoDiario, or else Cap2 or Cap3 as an amount. An uncaptured one uses the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias from the
    ''' settlement. F05, captured or not, uses that same settlement order with Cap3 as the daily
    ''' rate. Exento and Gravado are left for c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Indemnizacion As CLS_CONCEPTO

                Indemnizacion = mCONCEPTOS("32")
                If Indemnizacion.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Indemnizacion.Cap1 <> 0 Then
                        Indemnizacion.Total = Indemnizacion.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Indemnizacion.Cap2 <> 0 Then
                        Indemnizacion.Total = Indemnizacion.Cap2
                    ElseIf Indemnizacion.Cap3 <> 0 Then
                        Indemnizacion.Total = Indemnizacion.Cap3
                    Else
                        Indemnizacion.Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is converted back to days in Cap1: 12000 at SueldoDiario
                        ' 400 gives Cap1 = 30. Months count as 30 days, so IndemnizacionMeses 3
                        ' gives 90 days and a Total of 36000 at the same wage. If all four
                        ' settlement fields are 0, Cap1 and Total keep their previous values.
                        Indemnizacion.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        Indemnizacion.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Indemnizacion.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.IndeminizacionDias
                        Indemnizacion.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.AntiguedadDias
                        Indemnizacion.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' On F05, Cap3 is both the daily rate and, for AntiguedadMonto, the
                        ' divisor that turns the amount into days.
                        Indemnizacion.Cap1 = mFINIQUITO.AntiguedadMonto / Indemnizacion.Cap3
                        Indemnizacion.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Indemnizacion.Total = mFINIQUITO.IndemnizacionMeses * 30 * Indemnizacion.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.IndeminizacionDias
                        Indemnizacion.Total = mFINIQUITO.IndeminizacionDias * Indemnizacion.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        Indemnizacion.Cap1 = mFINIQUITO.AntiguedadDias
                        Indemnizacion.Total = mFINIQUITO.AntiguedadDias * Indemnizacion.Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ' se calcula indemnizacion 20 dias por año a la anterior a la fecha de baja 
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Indemnity at 20 days per year (32A). When captured, Cap1, or else Cap2, is the amount.
        ' Otherwise it is computed for F03 settlements and for workers whose Antiguedad is 15 or
        ' more. The two blocks are identical, so meeting both conditions just repeats the same
        ' result. Other cases keep the current Total. The full Total then goes to PGR3.
        Try
            With mCONCEPTOS
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim totalano As Double

                        'calcula total año
                        totalano = mFINIQUITO.AntiguedadDias
                        ' Years are AntiguedadDias / 365. A fraction of 0.49 or more rounds up to
                        ' the next whole year, and a smaller fraction keeps the fractional value.
                        ' So 2010 days is 5.507 and becomes 6, while 2000 days stays 5.479.
                        totalano = totalano / 365
                        'aplicar cheque de proporcionales
                        If totalano - Decimal.Truncate(totalano) >= 0.49 Then
                            totalano = Decimal.Truncate(totalano) + 1
                        Else
                            totalano = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 is the years figure times Antiguedad * 365, and the Total on the
                        ' next line is that Cap1 times SueldoDiario.
                        mCONCEPTOS("32A").Cap1 = totalano * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dim totalano As Double

                        'calcula total año
                        totalano = mFINIQUITO.AntiguedadDias
                        totalano = totalano / 365
                        'aplicar cheque de proporcionales
                        If totalano - Decimal.Truncate(totalano) >= 0.49 Then
                            totalano = Decimal.Truncate(totalano) + 1
                        Else
                            totalano = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS("32A").Cap1 = totalano * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If
                'agregamos al acumulador PGR3
                mCONCEPTOS("PGR3").Total += mCONCEPTOS("32A").Total
                ' PGR3 receives the full Total before any exemption. The Exento of 0 and the
                ' Gravado set here are later replaced by c_EXENTOS_INDEMNIZACION_, which caps the
                ' exempt part jointly with 32 and 33.
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement bonus (32B). When captured, Cap1, or else Cap2, is the amount; an uncaptured
    ''' concept keeps whatever Total it already had. Either way the Total is added to PGR2 and
    ''' marked fully taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            mCONCEPTOS0("PGR2").Total += mCONCEPTOS0("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    'prima antiguedad finiquito
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Seniority premium (33). The daily base is capped at twice gPARAMS02.SalarioMinimoZona.
        ' When captured, the Total is Cap1 days times the capped base, or Cap2 as an amount.
        ' Otherwise, for F03 or for a worker with Antiguedad of 15 or more, Total is the capped
        ' base times mFINIQUITO.PrimaAntiguedad times rounded years, and Cap1 records
        ' PrimaAntiguedad. Exempt parts are set later by c_EXENTOS_INDEMNIZACION_.
        Try
            Dim SalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SalarioMinimoZona * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioMinimoZona * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Years come from mFINIQUITO.Antiguedad, while the 15-year test below reads
                    ' the worker's Antiguedad. A fraction of 0.49 or more rounds up and a smaller
                    ' one is dropped, so 4.6 becomes 5 and 4.3 becomes 4.
                    Dim totalano As Double
                    'calcula total año
                    totalano = mFINIQUITO.Antiguedad
                    'aplicar cheque de proporcionales
                    If totalano - Decimal.Truncate(totalano) >= 0.49 Then
                        totalano = Decimal.Truncate(totalano) + 1
                    Else
                        totalano = Decimal.Truncate(totalano)
                    End If

                    'marcar complejidad por diurnas y nocturnas 46.8888
                    If mTRABAJADOR.SueldoDiario > SalarioMinimoZona * 2 Then
                        ' With SalarioMinimoZona 100, the base is capped at 200. A SueldoDiario of
                        ' 350 is above the cap, so PrimaAntiguedad 12 and 5 years give 200 * 12 *
                        ' 5 = 12000. A SueldoDiario of 180 is below it and would give 180 * 12 * 5
                        ' = 10800.
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = SalarioMinimoZona * 2 * mFINIQUITO.PrimaAntiguedad * totalano
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * totalano
                    End If
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim totalano As Double
                    'calcula total año
                    totalano = mFINIQUITO.Antiguedad
                    'aplicar cheque de proporcionales
                    If totalano - Decimal.Truncate(totalano) >= 0.49 Then
                        totalano = Decimal.Truncate(totalano) + 1
                    Else
                        totalano = Decimal.Truncate(totalano)
                    End If

                    'marcar complejidad por diurnas y nocturnas 46.8888
                    If mTRABAJADOR.SueldoDiario > SalarioMinimoZona * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = SalarioMinimoZona * 2 * mFINIQUITO.PrimaAntiguedad * totalano
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * totalano
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality award (40B). A captured Cap1 becomes the Total; otherwise the existing Total is
    ''' kept. Either way it is added to PGR1 and is fully taxed. p_41C_PREMIO_ASISTENCIA_CC_FIN_,
    ''' which runs later, can overwrite 40B's Total after this addition has already been made.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Percep Gravado
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS0("40B").Capturado Then mCONCEPTOS0("40B").Total = mCONCEPTOS0("40B").Cap1
            mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("40B").Total

            mCONCEPTOS0("40B").Exento = 0
            mCONCEPTOS0("40B").Gravado = mCONCEPTOS0("40B").Total - mCONCEPTOS0("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance award (41A). When captured, Cap2 takes precedence over Cap1, and the same amount
    ''' is copied to concept 53E. An uncaptured 41A keeps its Total and leaves 53E alone. The Total
    ''' is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Percep Gravado
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS0("41A").Capturado Then
                If mCONCEPTOS0("41A").Cap2 <> 0 Then
                    mCONCEPTOS0("41A").Total = mCONCEPTOS0("41A").Cap2
                Else
                    mCONCEPTOS0("41A").Total = mCONCEPTOS0("41A").Cap1

                End If
                mCONCEPTOS0("53E").Total = mCONCEPTOS0("41A").Total
            End If
            mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("41A").Total

            mCONCEPTOS0("41A").Exento = 0
            mCONCEPTOS0("41A").Gravado = mCONCEPTOS0("41A").Total - mCONCEPTOS0("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance award (41C). When captured, Cap1 is days times SueldoDiario, and that amount also
    ''' replaces 40B's Total, Exento and Gravado. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already run in
    ''' ProcesarCalculoFiniquito, so PGR1 holds 40B's earlier Total plus this 41C Total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Percep Gravado
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            If mCONCEPTOS0("41C").Capturado Then
                mCONCEPTOS0("41C").Total = mCONCEPTOS0("41C").Cap1 * mTRABAJADOR0.SueldoDiario
                mCONCEPTOS0("40B").Total = mCONCEPTOS0("41C").Total
                mCONCEPTOS0("40B").Exento = 0
                mCONCEPTOS0("40B").Gravado = mCONCEPTOS0("40B").Total - mCONCEPTOS0("40B").Exento
            End If
            mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("41C").Total
            mCONCEPTOS0("41C").Exento = 0
            mCONCEPTOS0("41C").Gravado = mCONCEPTOS0("41C").Total - mCONCEPTOS0("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    'Liquidacion de ahorros
    ' Se crea el nuevo concepto 44, para pagar o descontar el saldo total a favor de un trabajador
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Savings fund liquidation (44). When captured, the Total is the first nonzero of Cap1,
        ' Cap2 and Cap3, or 0. Otherwise it is the 54 balance, when present, plus concept 42's
        ' Total. Both routes treat the whole amount as exempt and assign it to EX44.
        Try
            With mCONCEPTOS
                Dim mConcepto44 As CLS_CONCEPTO 'Fondo ahorro Empresa
                mConcepto44 = mCONCEPTOS("44")

                If mConcepto44.Capturado Then  'Manual
                    If mConcepto44.Cap1 <> 0 Then
                        mConcepto44.Total = mConcepto44.Cap1
                    ElseIf mConcepto44.Cap2 <> 0 Then
                        mConcepto44.Total = mConcepto44.Cap2
                    ElseIf mConcepto44.Cap3 <> 0 Then
                        mConcepto44.Total = mConcepto44.Cap3
                    Else
                        mConcepto44.Total = 0
                    End If
                    mConcepto44.Exento = mConcepto44.Total
                    mCONCEPTOS("EX44").Total = mConcepto44.Exento
                Else    'Saldos
                    ' Without a 54 balance, Total and Exento keep their prior values, and concept
                    ' 42's Total is added onto them.
                    If Not mSALDOS("54") Is Nothing Then
                        mConcepto44.Total = mSALDOS("54").Saldo
                        mConcepto44.Exento = mSALDOS("54").Saldo
                    End If
                    mConcepto44.Total += mCONCEPTOS("42").Total
                    mConcepto44.Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = mConcepto44.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ' Se crea el nuevo concepto 44A, para pagar o descontar el saldo total a favor de un trabajador
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Uses the same scheme as concept 44 but with the 54A balance. The balance route adds its
        ' exempt amount onto EX44 with +=, so running 44 first yields their sum. The captured
        ' route assigns EX44 and replaces what 44 put there.
        Try
            With mCONCEPTOS
                Dim mConcepto44A As CLS_CONCEPTO 'Fondo ahorro Empresa
                mConcepto44A = mCONCEPTOS("44A")

                If mConcepto44A.Capturado Then  'Manual
                    If mConcepto44A.Cap1 <> 0 Then
                        mConcepto44A.Total = mConcepto44A.Cap1
                    ElseIf mConcepto44A.Cap2 <> 0 Then
                        mConcepto44A.Total = mConcepto44A.Cap2
                    ElseIf mConcepto44A.Cap3 <> 0 Then
                        mConcepto44A.Total = mConcepto44A.Cap3
                    Else
                        mConcepto44A.Total = 0
                    End If
                    mConcepto44A.Exento = mConcepto44A.Total
                    mCONCEPTOS("EX44").Total = mConcepto44A.Exento
                Else    'Saldos
                    If Not mSALDOS("54A") Is Nothing Then
                        mConcepto44A.Total = mSALDOS("54A").Saldo
                        mConcepto44A.Exento = mSALDOS("54A").Saldo
                    End If
                    mConcepto44A.Total += mCONCEPTOS("42").Total
                    mConcepto44A.Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += mConcepto44A.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region
    ''' <summary>
    ''' Grocery vouchers (45). Days come from DNOM when it is nonzero, otherwise from DVIG, plus
    ''' SEPD and DPEND. The monthly exempt limit is SalarioMinimoZona times those days. An
    ''' uncaptured amount is SueldoDiario times days times the voucher rate for the worker type; a
    ''' captured one is Cap1. The Total is then split against the limit into EX49, EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim AcumuladoAnual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula) + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Dim DiasLaboradosMes As Integer
            ' When both DVIG and DNOM are 0 the days stay at 0, so the limit is 0 and an
            ' uncaptured amount is 0.
            If mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total = 0 Then
                DiasLaboradosMes = CInt(mCONCEPTOS("DVIG").Total)
            ElseIf mCONCEPTOS("DVIG").Total = 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                DiasLaboradosMes = CInt(mCONCEPTOS("DNOM").Total)
            ElseIf mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                DiasLaboradosMes = CInt(mCONCEPTOS("DNOM").Total)
            End If

            DiasLaboradosMes = CInt(DiasLaboradosMes + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total)

            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
            Dim LimiteMensual As Double

            ' The division by 30 cancels the multiplication: SalarioMinimoZona 100 and 17 days
            ' give 3000 / 30 * 17 = 1700.
            LimiteMensual = SalarioMinimo * 30
            LimiteMensual = LimiteMensual / 30 * DiasLaboradosMes

            Dim VDespensa As Double = 0
            Dim MontoTabla As Double

            mCONCEPTOS("45").Total = VDespensa

            If mCONCEPTOS("45").Capturado Then
                VDespensa = mCONCEPTOS("45").Cap1
            Else
                ' A worker type starting with S uses ValesDespensaSp, and any other type uses
                ' ValesDespensaCp. With SueldoDiario 400, 17 days and a rate of 0.1, the amount is
                ' 680.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    MontoTabla = gPARAMS02.ValesDespensaSp
                Else
                    MontoTabla = gPARAMS02.ValesDespensaCp
                End If
                Dim Monto25Minimo As Double = mTRABAJADOR.SueldoDiario * DiasLaboradosMes * MontoTabla
                VDespensa = Monto25Minimo
            End If

            mCONCEPTOS("45").Total = VDespensa



            ' The exempt split happens only when there is an amount and Cap2 is 0. Otherwise EX49,
            ' EXEN, PGR1, Exento and Gravado are not touched.
            If (VDespensa <> 0 And mCONCEPTOS("45").Cap2 = 0) Then

                If LimiteMensual > 0 Then
                    If VDespensa + mANUALES("45").AcumuladoMensual > LimiteMensual Then
                        VDespensa = LimiteMensual
                    End If
                End If

                ' Rounds up only when the fraction is strictly above 0.5, so 10.5 stays 10 and
                ' 10.51 becomes 11.
                If VDespensa - Decimal.Truncate(VDespensa) > 0.5 Then
                    VDespensa = Decimal.Truncate(VDespensa) + 1
                Else
                    VDespensa = Decimal.Truncate(VDespensa)
                End If

                ' The exempt part is the whole Total while Total plus the month's accumulated
                ' vouchers stays within the limit; beyond that, the exempt part is the limit
                ' itself. With a limit of 1700, nothing accumulated and a Total of 2000, Exento is
                ' 1700 and 300 is added to PGR1.
                Dim VDespensaExento As Double = IIf(mCONCEPTOS("45").Total + mANUALES("45").AcumuladoMensual <= LimiteMensual, mCONCEPTOS("45").Total, LimiteMensual)
                mCONCEPTOS("EX49").Total = VDespensaExento
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total)
                mCONCEPTOS("45").Exento = VDespensaExento
                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento
            End If
            '======================================================================================
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement (45A). Only a captured concept yields an amount. Cap2 is taken as a net
    ''' figure; otherwise Cap1 is a monthly amount prorated by days worked and capped at 30 minimum
    ''' wages, rounded. An uncaptured 45A stays at the 0 set below. The Total is added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Inicializar valores.
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim DiasLaboradosMes As Double
            Dim JornadaAcumMesActual As Double
            Dim JornadaAcumMesAnterior As Double
            Dim JornadaAcumMes As Double
            Dim DiasDelMes As Double
            Dim TotalDiasDelMes As Double
            Dim SueldoMinimo As Double
            Dim ComplementoTotal As Double
            Dim ExentoTotal As Double

            mCONCEPTOS0("45A").Total = 0
            mTRABAJADOR0.LoadKardexBasico()

            ' Obtener dias del mes.
            DiasDelMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO0.FechaInicial), DateAndTime.Month(mPERIODO0.FechaInicial))

            ' Dias laborados.
            DiasLaboradosMes = mCONCEPTOS0("DVIG").Total + mCONCEPTOS0("DVAC").Total + mCONCEPTOS0("SEPD").Total + mCONCEPTOS0("DPEND").Total
            ' Days worked are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, so those day counters
            ' must already be filled in.
            DiasLaboradosMes = DiasLaboradosMes - mCONCEPTOS0("DAUS").Total + mCONCEPTOS0("DIASO").Total

            ' Dias acumulados.
            JornadaAcumMesAnterior = mANUALES0("DVIG").AcumuladoMensual + mANUALES0("DVAC").AcumuladoMensual + mANUALES0("SEPD").AcumuladoMensual + mANUALES0("DPEND").AcumuladoMensual
            JornadaAcumMesAnterior = JornadaAcumMesAnterior - mANUALES0("DAUS").AcumuladoMensual + mANUALES0("DIASO").AcumuladoMensual
            JornadaAcumMes = DiasLaboradosMes + JornadaAcumMesAnterior

            ' Obtener el sueldo minimo.
            SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)

            'Acumulado minimo mensual
            TotalDiasDelMes = SueldoMinimo * 30
            ' Math.Round without a mode rounds halves to the even number, so 2950.5 becomes 2950.
            TotalDiasDelMes = System.Math.Round(TotalDiasDelMes, 0)

            If mCONCEPTOS0("45A").Capturado Then
                If mCONCEPTOS0("45A").Cap2 <> 0 Then    'Total Neto
                    mCONCEPTOS0("45A").Total = mCONCEPTOS0("45A").Cap2
                Else
                    ' Cap1 of 3000 with 15 days gives 3000 / 30 * 15 = 1500. With a minimum of 100
                    ' the cap is 3000, so 1500 stands. Cap2 amounts are not capped.
                    mCONCEPTOS0("45A").Total = mCONCEPTOS0("45A").Cap1 / 30 * DiasLaboradosMes
                    If mCONCEPTOS0("45A").Total > TotalDiasDelMes Then
                        mCONCEPTOS0("45A").Total = TotalDiasDelMes
                    End If
                End If
            End If

            mCONCEPTOS0("PGR1").Total += mCONCEPTOS0("45A").Total
            mCONCEPTOS0("45A").Exento = 0
            mCONCEPTOS0("45A").Gravado = mCONCEPTOS0("45A").Total - mCONCEPTOS0("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    'liquidacion de la caja de ahorro
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Savings box liquidation (49Y). A captured concept takes its first nonzero capture field.
        ' Otherwise, when the balance collection has a 49Y entry, the Total is the Saldo of the 64
        ' entry. No exempt, taxed or accumulator values are set here.
        Try
            Dim Concepto49Y As CLS_CONCEPTO 'Fondo ahorro Empresa
            Concepto49Y = mCONCEPTOS("49Y")

            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Concepto49Y.Capturado Then  'Manual
                If Concepto49Y.Cap1 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap1
                ElseIf Concepto49Y.Cap2 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap2
                ElseIf Concepto49Y.Cap3 <> 0 Then
                    Concepto49Y.Total = Concepto49Y.Cap3
                Else
                    Concepto49Y.Total = 0
                End If
            Else    'Saldos
                If Not mSALDOS("49Y") Is Nothing Then
                    Concepto49Y.Total = mSALDOS("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box interest (49Z). Only a captured concept changes, and its Total becomes the first
    ''' nonzero capture field or 0. An uncaptured 49Z keeps its Total, and no accumulators are
    ''' updated.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Concepto49Z As CLS_CONCEPTO 'Fondo ahorro intereses
            Concepto49Z = mCONCEPTOS("49Z")

            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Concepto49Z.Capturado Then  'Manual
                If Concepto49Z.Cap1 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap1
                ElseIf Concepto49Z.Cap2 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap2
                ElseIf Concepto49Z.Cap3 <> 0 Then
                    Concepto49Z.Total = Concepto49Z.Cap3
                Else
                    Concepto49Z.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settlement income tax. The taxable base is the period's PGR1 plus the month's accumulated
    ''' PGR1, or the captured PGR1 Cap1 alone; PGR2 and PGR3 are not part of it. Tax from table 113
    ''' and credit from table 115 each subtract what was already recorded this month. Their
    ''' difference goes to 51 when positive or, prorated by days, to 51A when not. A captured 51 or
    ''' 51A overrides the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TotalPercepciones_Gravada As Double
        Try
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES
            'Variables para calcular el ISPT
            Dim ImpuestoTotalTx As Double
            Dim CreditoTotal As Double
            Dim ImpuestoNeto As Double
            Dim ImpuestoNeto30 As Double
            Dim ImpuestoNet As Double
            Dim Proyectado As Double

            'Traer a moneda actual
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            'Traer a moneda vieja
            Dim TablaCEHM As CLS_TABLAS_IMPUESTOS
            Dim TablaCEN30 As CLS_TABLAS_IMPUESTOS
            Dim LimiteInf As Double
            Dim CuotaFija As Double
            Dim GradImpoTx As Double
            Dim GradImpoMto As Double
            Dim CuotaFijaCEHM As Double
            Dim PorcGradImpoMto As Double
            Dim PorcLimiteInf As Double
            Dim MesesTrab As Integer 'Declarar Meses trabajados.
            Dim DiasLabSem As System.Data.DataTable ' Guarar dias labored semana

            'Para los Conceptos del 86 al 95
            Dim MontoACalcularEnTodasLasSemanas As Double
            Dim DiasLaboradosSemActuales As Double
            Dim DiasLaboradosAcumMes As Double
            Dim TotalTenerEnTodasLasSemanas As Double

            'dias laborados en la semana
            Dim DiasLaboradosSem As Double
            'Variables para Salvar el subsidio al empleo.
            Dim DiasLaboradosAcum As Double
            Dim DiasLaboradosSemAnteriores As Double
            Dim SubsidioAcumuladoMensual As Double

            MesesTrab = mPERIODO0.SecuenciasMes - mPERIODO0.SecuenciaActual + 1
            'Dias laborados del periodo
            DiasLaboradosSem = mCONCEPTOS0("DVIG").Total + mCONCEPTOS0("DVAC").Total + mCONCEPTOS0("SEPD").Total + mCONCEPTOS0("DPEND").Total

            If MesesTrab <= 0 Then MesesTrab = 1

            '1. Tomar los compl basado en el periodo seleccionado
            If mCONCEPTOS0("PGR1").Capturado = True Then
                ' A captured PGR1 replaces the base with Cap1 alone, without adding the monthly
                ' accumulation.
                mCONCEPTOS0("PGR1").Total = mCONCEPTOS0("PGR1").Cap1
                TotalPercepciones_Gravada = mCONCEPTOS0("PGR1").Total
            Else
                TotalPercepciones_Gravada = mCONCEPTOS0("PGR1").Total + mANUALES0("PGR1").AcumuladoMensual
            End If


            'Tomar Tabla de la base de datos, si no se elige un criterio de cuantas en el mes
            TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalPercepciones_Gravada)
            ' The three tables are looked up with the same taxable base. Table 113 supplies the
            ' tax bracket and table 115 the credit.
            TablaCEHM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalPercepciones_Gravada)
            TablaCEN30 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalPercepciones_Gravada)


            '1. Calcular el impuesto
            If mCONCEPTOS0("IMP1").Capturado Then
                ' A captured IMP1 replaces the computed tax entirely, with no monthly subtraction.
                mCONCEPTOS0("IMP1").Total = mCONCEPTOS0("IMP1").Cap1
            Else
                'Calcular los datos Para impuesto
                LimiteInf = TablaISPT.LimiteInferior
                ' Tax is (base - LimiteInferior) * Excedente% + CuotaFija, less the IMP1 already
                ' withheld in the month. A base of 10000, lower limit 6000, Excedente 10 and
                ' CuotaFija 300 give 700; with 200 already withheld, IMP1 is 500.
                CuotaFija = TablaISPT.CuotaFija
                PorcLimiteInf = TablaISPT.Excedente / 100
                'Calcular el Impuesto Neto
                ImpuestoNeto = ((TotalPercepciones_Gravada - LimiteInf) * PorcLimiteInf) + CuotaFija
                'Restar si ya tenia impuesto retenidos
                mCONCEPTOS0("IMP1").Total = (ImpuestoNeto - mANUALES0("IMP1").AcumuladoMensual)
            End If


            If mCONCEPTOS0("CRED").Capturado Then
                mCONCEPTOS0("CRED").Total = mCONCEPTOS0("CRED").Cap1
            Else
                ' The credit is table 115's CuotaFija less the credit already recorded in the
                ' month, unless CRED is captured.
                CuotaFijaCEHM = TablaCEN30.CuotaFija
                mCONCEPTOS0("CRED").Total = CuotaFijaCEHM - mANUALES0("CRED").AcumuladoMensual
            End If

            ImpuestoNet = mCONCEPTOS0("IMP1").Total - mCONCEPTOS0("CRED").Total


            ' A positive net goes to 51 and clears 51A.
            If ImpuestoNet > 0 Then
                mCONCEPTOS0("51").Total = ImpuestoNet
                mCONCEPTOS0("51A").Total = 0
            Else
                mCONCEPTOS0("51").Total = 0
                ' A zero or negative net is scaled by the period's days over 30, where days are
                ' DVIG + DVAC + SEPD + DPEND. A net of -300 with 15 days gives -150 in 51A.
                ImpuestoNet = (ImpuestoNet / 30 * DiasLaboradosSem)
                mCONCEPTOS0("51A").Total = ImpuestoNet
            End If

            '======================================================
            'Validar si es Manual
            '======================================================
            If mCONCEPTOS0("51").Capturado Then
                mCONCEPTOS0("51").Total = mCONCEPTOS0("51").Cap1
                mCONCEPTOS0("51A").Total = 0
            End If
            ' 51A is checked last, so if both 51 and 51A are captured, 51A keeps its Cap1 and 51
            ' ends at 0.
            If mCONCEPTOS0("51A").Capturado Then
                mCONCEPTOS0("51A").Total = mCONCEPTOS0("51A").Cap1
                mCONCEPTOS0("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Voucher deduction (53). It takes the captured Cap1, or otherwise mirrors concept 45's Total
    ''' with negatives floored to 0. It runs after p_45_ValesDespensa_FIN in
    ''' ProcesarCalculoFiniquito, so it sees that Total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS0("53").Capturado Then
                mCONCEPTOS0("53").Total = mCONCEPTOS0("53").Cap1
            Else
                If mCONCEPTOS0("45").Total < 0 Then
                    mCONCEPTOS0("53").Total = 0
                Else
                    mCONCEPTOS0("53").Total = mCONCEPTOS0("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund return (54B). When captured, it takes the first nonzero capture field or 0.
    ''' Otherwise, when a 54 balance exists, the Total is the 54 and 54A balances plus twice concept
    ''' 42's Total, less what 54B accumulated this year. Balances of 1000 and 1000, a 42 Total of
    ''' 100 and 300 accumulated give 1000 + 1000 + 200 - 300 = 1900.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim AntAcum As Double
            AntAcum = mANUALES("54B").AcumuladoAnual
            Dim Concepto54B As CLS_CONCEPTO 'Fondo ahorro Empresa
            Concepto54B = mCONCEPTOS("54B")
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Concepto54B.Capturado Then  'Manual
                If Concepto54B.Cap1 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap1
                ElseIf Concepto54B.Cap2 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap2
                ElseIf Concepto54B.Cap3 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap3
                Else
                    Concepto54B.Total = 0
                End If

            Else    'Saldos
                If Not mSALDOS("54") Is Nothing Then
                    Concepto54B.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + mCONCEPTOS0("42").Total * 2 - AntAcum
                End If
            End If

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ' Nuevo concepto 58 para Liquidaciones cuota sindical
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union dues (58). The Total is reset to 0, then set from the captured Cap1 or, when DVIG
        ' is nonzero, by a company rule. The flat CuotaSindicalMonto applies to category S outside
        ' the listed company codes when that amount is nonzero, or to company 005 outside branch
        ' 005. Other category S workers get 3% of pay in company 003, or twice the flat amount
        ' less the month's 58A accumulation in company 009.
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SalarioMinimo As Double
            SalarioMinimo = gPARAMS02.SalarioMinimoZona
            mCONCEPTOS0("58").Total = 0
            If mCONCEPTOS0("58").Capturado Then
                mCONCEPTOS0("58").Total = mCONCEPTOS0("58").Cap1
            Else
                If mCONCEPTOS0("DVIG").Total <> 0 Then


                    ' VB And and Or evaluate both sides, so every Trim in this condition runs
                    ' regardless of earlier results.
                    If (mTRABAJADOR0.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR0.ClaveCompania.Trim <> "001" And mTRABAJADOR0.ClaveCompania.Trim <> "002" And mTRABAJADOR0.ClaveCompania.Trim <> "003" And mTRABAJADOR0.ClaveCompania.Trim <> "004" And mTRABAJADOR0.ClaveCompania.Trim <> "006" And mTRABAJADOR0.ClaveCompania.Trim <> "012" And mTRABAJADOR0.ClaveCompania.Trim <> "009")) Or
                        (mTRABAJADOR0.ClaveCompania.Trim = "005" And mTRABAJADOR0.ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOS0("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR0.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR0.ClaveCompania.Trim = "003" Then
                            ' SueldoDiario 400 with DNOM 15 gives 400 * 0.03 * 15 = 180.
                            mCONCEPTOS0("58").Total = mTRABAJADOR0.SueldoDiario * 0.03 * mCONCEPTOS0("DNOM").Total
                        End If


                        If mTRABAJADOR0.ClaveCompania.Trim = "009" And mCONCEPTOS0("DNOM").Total > 0 Then
                            mCONCEPTOS0("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES0("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ' Nuevo Concepto 58A para liquidación seguro de vida
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 58A applies to companies 009 and 012 for category S workers with at least one
        ' DNOM day. It takes the captured Cap1, or else a top-up that brings the month's
        ' accumulation to 69: 40 accumulated gives 29. With 69 or more accumulated, or outside
        ' these conditions, the Total is left as it was.
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mTRABAJADOR0.ClaveCompania.Trim = "009" Or mTRABAJADOR0.ClaveCompania.Trim = "012" Then
                If (mTRABAJADOR0.CategoriaFactor.Trim() = "S" And mCONCEPTOS0("DNOM").Total >= 1) Then

                    If mCONCEPTOS0("58A").Capturado Then
                        mCONCEPTOS0("58A").Total = mCONCEPTOS0("58A").Cap1
                    Else
                        If mANUALES0("58A").AcumuladoMensual < 69 Then
                            mCONCEPTOS0("58A").Total = 69 - mANUALES0("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ' Concepto 58B, Para recurdar pagar cuotas sindicales retroactivas de un mes anterior
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same top-up scheme as 58A with a monthly target of 5. Two accumulated gives 3,
        ' and 5 or more leaves the Total unchanged.
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mTRABAJADOR0.ClaveCompania.Trim = "009" Or mTRABAJADOR0.ClaveCompania.Trim = "012" Then
                If (mTRABAJADOR0.CategoriaFactor.Trim() = "S" And mCONCEPTOS0("DNOM").Total >= 1) Then
                    If mCONCEPTOS0("58B").Capturado Then
                        mCONCEPTOS0("58B").Total = mCONCEPTOS0("58B").Cap1
                    Else
                        If mANUALES0("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOS0("58B").Total = 5 - mANUALES0("58B").AcumuladoMensual

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ' Concepto para cobrar seguro de vivienda bimestral debido a que ya no se aplica el retroactivo
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Housing insurance (66). It is 0 when concept 56 has no Total. Otherwise a captured 66
        ' takes its first nonzero capture field. An uncaptured one tops the bimonthly accumulation
        ' up to gPARAMS02.PolizaSeguroInfonavit: a policy of 15 with 10 accumulated gives 5, and
        ' 15 or more gives 0. ProcesarCalculoFiniquito calls it only when DVIG is above 0, after
        ' d_56_CreditoInfonavit.
        Try
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO

            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONCEPTOS0("56").Total = 0 Then
                mCONCEPTOS0("66").Total = 0
            Else
                If mCONCEPTOS0("66").Capturado Then
                    If mCONCEPTOS0("66").Cap1 <> 0 Then
                        mCONCEPTOS0("66").Total = mCONCEPTOS0("66").Cap1
                    ElseIf mCONCEPTOS0("66").Cap2 <> 0 Then
                        mCONCEPTOS0("66").Total = mCONCEPTOS0("66").Cap2
                    ElseIf mCONCEPTOS0("66").Cap3 <> 0 Then
                        mCONCEPTOS0("66").Total = mCONCEPTOS0("66").Cap3
                    Else
                        ' All three capture fields are 0 at this point, so this assigns 0.
                        mCONCEPTOS0("66").Total = mCONCEPTOS0("66").Cap1
                    End If
                Else
                    If mANUALES0("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOS0("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES0("66").AcumuladoBimestral
                    Else
                        mCONCEPTOS0("66").Total = 0
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overdraft (99). Only a captured Cap1 sets the Total; otherwise it is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO

            If mCONCEPTOS0("99").Capturado Then
                mCONCEPTOS0("99").Total = mCONCEPTOS0("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


    '========================================================================================


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim fecha_inicio As Date
            Dim fecha_fin As Date
            Dim CantidadAusentismo As Integer = 0
            Dim fecha_rev As Date
            Dim ValorEmpalme As Integer = 0

            CantidadAusentismo = 0
            ValorEmpalme = 0
            If mCONCEPTOS0("DINCAP").Capturado Then
                mCONCEPTOS0("DINCAP").Total = mCONCEPTOS0("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fecha_inicio = mPERIODO0.FechaCorteInicial
                    fecha_fin = mPERIODO0.FechaCorteFinal
                Else
                    fecha_inicio = mPERIODO0.FechaInicial
                    fecha_fin = mPERIODO0.FechaFinal
                End If

                'Aplicar regla para empalmar los dias de incapacidad
                If mTRABAJADOR0.FechaUltimoMov >= fecha_inicio And mTRABAJADOR0.FechaUltimoMov <= fecha_fin Then
                    ' Starting at the last movement date keeps days before that movement out of
                    ' the count.
                    fecha_inicio = mTRABAJADOR0.FechaUltimoMov
                End If


                Dim dtAusentimos As DataTable = mTRABAJADOR0.GetAusentismos
                If Not dtAusentimos Is Nothing Then
                    ' Each matching row counts as one day. When GetAusentismos returns Nothing,
                    ' the count stays 0.
                    Dim dtrowsausentimo() As DataRow = dtAusentimos.Select("(fecha_ausentismo>=#" & Format(fecha_inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(fecha_fin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))")
                    CantidadAusentismo = dtrowsausentimo.Length

                End If
                mCONCEPTOS0("DINCAP").Total = CantidadAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unjustified absence days (DIASF). The count is the captured Cap1, or, only when
        ' gPARAMS02.PagoVigencia is NO, the number of gdtFALTAS rows whose cve146 equals the
        ' worker key. Any other PagoVigencia value leaves DIASF as it was.
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO

            Dim Fecha As Date
            Dim Fecha2 As Date
            Dim CantidadAusentismo As Integer
            CantidadAusentismo = 0
            If mCONCEPTOS0("DIASF").Capturado Then
                mCONCEPTOS0("DIASF").Total = mCONCEPTOS0("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = mPERIODO0.FechaCorteInicial
                        Fecha2 = mPERIODO0.FechaCorteFinal
                    Else
                        Fecha = mPERIODO0.FechaInicial
                        Fecha2 = mPERIODO0.FechaFinal
                    End If
                    If mTRABAJADOR0.FechaUltimoMov >= Fecha And mTRABAJADOR0.FechaUltimoMov <= Fecha2 Then
                        Fecha = mTRABAJADOR0.FechaUltimoMov
                    End If
                    Dim strfiltro As String = "(cve146='" & mTRABAJADOR0.Clave.Trim & "')"
                    Dim dtrowfalta() As DataRow = gdtFALTAS.Select(strfiltro)
                    CantidadAusentismo = dtrowfalta.Length
                    ' Payroll type 1 is limited to 6 days, so 8 matching rows give 6. The count is
                    ' written to both Cap1 and Total.
                    If mTRABAJADOR0.ClaveTipoNomina.Trim = "1" And CantidadAusentismo > 6 Then
                        CantidadAusentismo = 6
                    End If
                    mCONCEPTOS0("DIASF").Cap1 = CantidadAusentismo
                    mCONCEPTOS0("DIASF").Total = CantidadAusentismo
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked (DVIG). A nonzero Cap1 or a captured flag uses Cap1. Otherwise DVIG is
    ''' DiasTrabajados minus vacation days. With PagoConfianza on, a worker not of type SA in a
    ''' month-end period of 15 or more days is held to 15 when DiasTrabajados exceeds 15: 16 days
    ''' with 3 vacation days give 15 - 3 = 12. Negative results are raised to 0, and DVAC must
    ''' already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAusentimos As DataTable
        Dim dtrowsausentimo() As DataRow
        Dim CantidadAusentismo As Integer = 0
        Try
            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS0("DVIG").Cap1 <> 0 Or mCONCEPTOS0("DVIG").Capturado = True Then
                mCONCEPTOS0("DVIG").Total = mCONCEPTOS0("DVIG").Cap1
            Else
                'Pago Vigencia por departamento
                If gPARAMS02.PagoConfianza = True Then
                    If mTRABAJADOR0.TipoTrabajador.Trim = "SA" Or (mPERIODO0.IsMesFin = False) Then
                        mCONCEPTOS0("DVIG").Total = mTRABAJADOR0.DiasTrabajados - mCONCEPTOS0("DVAC").Total
                    ElseIf mPERIODO0.Dias >= 15 And mTRABAJADOR0.DiasTrabajados > 15 Then
                        mCONCEPTOS0("DVIG").Total = 15 - mCONCEPTOS0("DVAC").Total
                    Else
                        mCONCEPTOS0("DVIG").Total = mTRABAJADOR0.DiasTrabajados - mCONCEPTOS0("DVAC").Total
                    End If
                Else
                    mCONCEPTOS0("DVIG").Total = mTRABAJADOR0.DiasTrabajados - mCONCEPTOS0("DVAC").Total
                End If
            End If

            If mCONCEPTOS0("DVIG").Total < 0 Then mCONCEPTOS0("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence days (DAUS). Counts absence rows of types F, I, O, P, R, S and PE between the
    ''' period's cut-off dates and subtracts that count from DVIG, keeping DVIG at 0 or above. DVIG
    ''' therefore has to be computed first: DVIG 15 with 3 rows gives DAUS 3 and DVIG 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAusentimos As DataTable
        Dim dtrowsausentimo() As DataRow
        Dim CantidadAusentismo As Integer
        Try

            Dim mTRABAJADOR0 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO0 As CLS_PERIODO = mPERIODO

            Dim Mes As Integer = mPERIODO0.FechaCorteFinal.Month.ToString() - 1
            Dim Anio As Integer = mPERIODO0.FechaCorteFinal.Year.ToString()
            If Mes <= 0 Then Mes = 12 : Anio = Anio - 1

            Dim Fecha As Date
            Dim Fecha2 As Date
            Fecha = CDate("23" & "/" & CType(Mes, String) & "/" & CType(Anio, String))
            Fecha2 = CDate("22" & "/" & mPERIODO0.FechaCorteFinal.Month.ToString() & "/" & mPERIODO0.FechaCorteFinal.Year.ToString())

            dtAusentimos = mTRABAJADOR0.GetAusentismos
            If Not dtAusentimos Is Nothing Then
                Dim strDType As String = "(fecha_ausentismo>=#" & Format(mPERIODO0.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO0.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                dtrowsausentimo = dtAusentimos.Select(strDType)
                CantidadAusentismo = dtrowsausentimo.Length
            End If

            mCONCEPTOS0("DAUS").Total = 0
            mCONCEPTOS0("DAUS").Total = CantidadAusentismo
            mCONCEPTOS0("DVIG").Total -= mCONCEPTOS0("DAUS").Total
            If mCONCEPTOS0("DVIG").Total < 0 Then mCONCEPTOS0("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay (TOTA) is percepciones minus deducciones, rounded to whole pesos. The removed cents
    ''' go to REDO and are added to DEDU, so PERC - DEDU matches the rounded TOTA. 3800.40 rounds to
    ''' 3800 with REDO 0.40, raising DEDU by 0.40. 3800.60 rounds to 3801 with REDO -0.40, lowering
    ''' DEDU by 0.40. Math.Round sends halves to even, so 3800.50 becomes 3800.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Total As Double
            mCONCEPTOS0("TOTA").Total = mCONCEPTOS0("PERC").Total - mCONCEPTOS0("DEDU").Total
            Dim LiqCaja As Double

            'redondear a pesos
            LiqCaja = System.Math.Round(mCONCEPTOS0("TOTA").Total, 0)
            Total = mCONCEPTOS0("TOTA").Total - LiqCaja
            Total = System.Math.Round(Total, 2)
            mCONCEPTOS0("REDO").Total = Total

            '==========================================================================
            'Sumar el redondeo a la deducción total
            '==========================================================================
            mCONCEPTOS0("TOTA").Total = LiqCaja
            mCONCEPTOS0("DEDU").Total += mCONCEPTOS0("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Exempt split for indemnity concepts 32, 32A and 33. The limit is gPARAMS02.SalarioMinimoDf
    ''' times 90 times whole years of service, filled in the order 32, then 32A, then 33. Whatever
    ''' is left over in each concept becomes its Gravado. This overwrites the Exento and Gravado
    ''' that p_32A_INDEMNIZACION_20_DIAS_AÑO_ set earlier.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim AñosOAntigue As Integer
                Dim UMA As Double
                Dim TotalPagar As Double
                Dim Concepto33 As Double
                Dim Concepto32A As Double
                Dim Concepto32 As Double
                Dim LimiteDfPagoUnaVez As Double
                Dim TotalPagarExento As Double
                Dim Exento33 As Double
                Dim Exento32A As Double
                Dim Exento32 As Double

                ' Math.Round rounds halves to even, so 4.5 years gives 4 and 5.5 gives 6. Zero
                ' years make the limit 0, and then any positive Total ends up fully taxed.
                AñosOAntigue = Math.Round(mTRABAJADOR.Antiguedad, 0)

                UMA = gPARAMS02.SalarioMinimoDf

                'Pagar 90 dias
                LimiteDfPagoUnaVez = UMA * 90 * AñosOAntigue

                TotalPagar = .Item("32").Total + .Item("32A").Total + .Item("33").Total
                Concepto32 = .Item("32").Total
                Concepto32A = .Item("32A").Total
                Concepto33 = .Item("33").Total

                Exento33 = 0
                Exento32A = 0
                Exento32 = 0

                ' SalarioMinimoDf 100 and 5 years give a limit of 45000. With 32 = 30000, 32A =
                ' 10000 and 33 = 12000, the sum of 52000 exceeds it. Concept 32 is fully exempt,
                ' 32A uses 10000 of the remaining 15000, and 33 gets the last 5000, leaving 7000
                ' of 33 taxed.
                If TotalPagar > 0 Then
                    If TotalPagar <= LimiteDfPagoUnaVez Then
                        Exento32 = Concepto32
                        Exento32A = Concepto32A
                        Exento33 = Concepto33
                    Else
                        ' Once concept 32 alone reaches the limit, 32A and 33 keep an exempt part
                        ' of 0.
                        If Concepto32 >= LimiteDfPagoUnaVez Then
                            Exento32 = LimiteDfPagoUnaVez
                        Else
                            Exento32 = Concepto32

                            If Concepto32A >= LimiteDfPagoUnaVez - Exento32 Then
                                Exento32A = LimiteDfPagoUnaVez - Exento32
                            Else
                                Exento32A = Concepto32A
                                If Concepto33 >= LimiteDfPagoUnaVez - Exento32 - Exento32A Then
                                    Exento33 = LimiteDfPagoUnaVez - Exento32 - Exento32A
                                Else
                                    Exento33 = Concepto33
                                End If
                            End If

                        End If
                    End If
                Else
                    Exento32 = 0
                    Exento32A = 0
                    Exento33 = 0
                End If

                mCONCEPTOS("EX32").Total = Exento32
                mCONCEPTOS("EX32A").Total = Exento32A
                mCONCEPTOS("EX33").Total = Exento33

                mCONCEPTOS("32").Exento = Exento32
                mCONCEPTOS("32A").Exento = Exento32A
                mCONCEPTOS("33").Exento = Exento33

                mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
                mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed sequence for one settlement. Day counters run first because later amounts read DVIG,
    ''' DAUS, DNOM, DVAC and SEPD. Perceptions follow, then the indemnity exempt split,
    ''' fnAplicaPercepciones and the totals, then deductions and tax, provisions, and final totals.
    ''' Several steps read values set by the calls before them, so moving a call can change results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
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
                ' The seventh-day counter runs only for SEMANAL periods whose payroll type is not
                ' 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '======================================================================================
                'Percepciones
                '======================================================================================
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
                ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, because
                ' it can seed concept 21 with the vacation days and mark it captured.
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
                '------------------------
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Once 32, 32A, 32B and 33 have their Totals, the next call divides 32, 32A and 33
                ' into exempt and taxed parts.
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                '------------------------
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds 40B to PGR1 before
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ can replace 40B's Total.
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'F=Finiquito
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Vouchers run after the day counters and before d_53_VALES_DESPENSA_FIN, which
                ' copies concept 45's Total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The percepciones pass and, below, the balances and deductions pass receive F as
                ' the run type, as p_42_FondoAhorro does.
                Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Descuentos
                Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' ISPTProyectaPeriodo values 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN, 2
                ' uses d_51_ISPT_Proyecta, and any other number skips the tax step. A value that
                ' CInt cannot convert raises an exception here; the outer catch reports it, and
                ' the remaining steps do not run.
                Select Case CInt(gPARAMS02.ISPTProyectaPeriodo)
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

                ' The Infonavit credit, and further down the housing insurance, run only when DVIG
                ' is above 0 at this point.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Otros Descuentos
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Percepciones/deducciones/netos
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is recomputed after the provisions and deductions, so the closing steps see
                ' the final percepciones.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
