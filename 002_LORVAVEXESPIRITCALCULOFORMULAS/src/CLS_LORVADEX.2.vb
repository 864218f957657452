' Computes individual payroll concepts for one worker and period, each stored under a code key in
' a shared concepts collection. Every method reads the captured inputs Cap1, Cap2 and Cap3 and the
' Capturado flag of its concept, writes that concept's Total, Exento and Gravado, and adds amounts
' into shared accumulators such as PGR1, EXEN, EX17, EX19 and EX21. Because the accumulators are
' increased rather than assigned, calling a method twice on the same collection counts its amount
' twice. Order matters: when vacation premium is not captured, it is derived from the totals of
' concepts 20 and 20A, so those methods must run first. Any exception is shown in a message box
' and not rethrown, so values already written to the collection stay as they are.
Imports System.Windows.Forms

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits concept 14 into a taxable part from Cap1 and an exempt part from Cap2. For example,
    ''' Cap1 = 800 and Cap2 = 200 give a Total of 1000, add 800 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            mCOL = mCONCEPTOS
            Dim C_Gravable As Double
            Dim C_Exento As Double
            With mCOL
                ' A zero capture leaves its local at zero, so an empty concept contributes nothing
                ' to either accumulator.
                If .Item("14").Cap1 <> 0 Then
                    C_Gravable = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    C_Exento = .Item("14").Cap2
                End If
                ' Total, Exento and Gravado are always set from the two captures, so earlier
                ' values of concept 15's siblings are irrelevant here.
                .Item("14").Total = C_Gravable + C_Exento
                .Item("PGR1").Total = .Item("PGR1").Total + C_Gravable
                .Item("EXEN").Total = .Item("EXEN").Total + C_Exento
                .Item("14").Exento = C_Exento
                .Item("14").Gravado = C_Gravable
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Pays Cap1 days at twice the daily salary. For example, Cap1 = 3 with SueldoDiario = 400
    ''' gives 3 * 800 = 2400, all of it taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            mCOL = mCONCEPTOS
            With mCOL
                ' Both branches compute Cap1 * 2 * SueldoDiario, so a captured Cap1 of zero and an
                ' uncaptured concept with Cap1 zero both end with a Total of zero.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0

                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' The full total goes to PGR1 because this concept has no exempt portion.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                .Item("15").Exento = 0


                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When captured, takes the first nonzero of Cap1, Cap2, Cap3 as the amount.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            mCOL = mCONCEPTOS
            With mCOL
                ' If the concept is not captured, or all three captures are zero, Total keeps
                ' whatever value it already had, and that value is still added to PGR1 below.
                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1
                    ElseIf .Item("16").Cap2 <> 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    ElseIf .Item("16").Cap3 <> 0 Then
                        .Item("16").Total = .Item("16").Cap3
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the captured amount for concept 17B and splits it into exempt and taxable parts,
    ''' capped by multiples of the minimum wage returned by GetSalarioMinimo_.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim SalarioMinimo As Double
            Dim mPeriodos As CLS_PERIODO
            mCOL = mCONCEPTOS
            mPeriodos = mPERIODO
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPeriodos)
            With mCOL
                ' Only a captured concept sets Total and adds it to PGR1; otherwise any existing
                ' Total is still split below but not added to PGR1.
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                End If
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                ' Half of the total is exempt, up to 5 minimum wages when Cap1 is below 2 and up
                ' to 10 otherwise. With a minimum wage of 200 and Cap1 = 1, a total of 1000 gives
                ' 500 exempt; a total of 3000 gives half 1500, capped at 1000, leaving 2000
                ' taxable.
                If .Item("17B").Total <> 0 Then
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > (SalarioMinimo * 5) Then
                            .Item("17B").Exento = (SalarioMinimo * 5)
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > (SalarioMinimo * 10) Then
                            .Item("17B").Exento = (SalarioMinimo * 10)
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If
                    ' Only the exempt part feeds EX17; this method does not add to EXEN.
                    .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days times daily salary times the gPARAMS02.PrimaDominical
    ''' factor, with one minimum wage per day exempt, then lets a captured EX19 replace the exempt
    ''' accumulator.
    ''' </summary>
    Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMinimo As Double
        Dim mPeriodos As CLS_PERIODO
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            mPeriodos = mPERIODO
            mCOL = mCONCEPTOS
            ' The concept is processed when either capture is nonzero or it is flagged as
            ' captured; Cap2 takes precedence over Cap1.
            If mCOL.Item("19").Cap1 <> 0 Or mCOL.Item("19").Cap2 <> 0 Or mCOL.Item("19").Capturado = True Then
                ' The Cap2 path skips the worker-type, department, position and rest-day
                ' exclusions that guard the Cap1 path.
                If mCOL.Item("19").Cap2 <> 0 Then
                    mCOL.Item("19").Total = mCOL.Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    SalarioMinimo = GetSalarioMinimo_(mTRAB, mPeriodos)
                    ' The exempt limit is the minimum wage per day worked. With 2 days,
                    ' SueldoDiario 500 and a factor of 0.25, Total is 250; with a minimum wage of
                    ' 200 the limit is 400, so all 250 is exempt and Gravado is 0.
                    If mCOL.Item("19").Total > SalarioMinimo * mCOL.Item("19").Cap2 Then
                        mCOL.Item("EX19").Total = SalarioMinimo * mCOL.Item("19").Cap2
                        mCOL.Item("19").Exento = SalarioMinimo * mCOL.Item("19").Cap2
                        mCOL.Item("19").Gravado = mCOL.Item("19").Total - mCOL.Item("19").Exento
                    Else
                        mCOL.Item("EX19").Total = mCOL.Item("19").Total
                        mCOL.Item("19").Exento = mCOL.Item("19").Total
                        mCOL.Item("19").Gravado = mCOL.Item("19").Total - mCOL.Item("19").Exento
                    End If
                Else
                    If mCOL.Item("19").Cap1 <> 0 Then
                        ' Exclusion lists are matched as ",value," inside the parameter text, so
                        ' each entry must be surrounded by commas, including the first and last.
                        ' Exit Function leaves Total unchanged and also skips the EX19 override at
                        ' the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose rest day is Sunday (either rest day trimmed equals
                        ' "DOMINGO") receives no premium through the Cap1 path.
                        If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then Exit Function

                        mCOL.Item("19").Total = mCOL.Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                        SalarioMinimo = GetSalarioMinimo_(mTRAB, mPeriodos)
                        If mCOL.Item("19").Total > SalarioMinimo * mCOL.Item("19").Cap1 Then
                            mCOL.Item("EX19").Total = SalarioMinimo * mCOL.Item("19").Cap1
                            mCOL.Item("19").Exento = SalarioMinimo * mCOL.Item("19").Cap1
                            mCOL.Item("19").Gravado = mCOL.Item("19").Total - mCOL.Item("19").Exento
                        Else
                            mCOL.Item("EX19").Total = mCOL.Item("19").Total
                            mCOL.Item("19").Exento = mCOL.Item("19").Total
                            mCOL.Item("19").Gravado = mCOL.Item("19").Total - mCOL.Item("19").Exento
                        End If
                    End If
                End If
            End If
            ' A captured EX19 overrides the computed exempt total with its first nonzero capture,
            ' or zero when all are zero; the Exento field of concept 19 is not updated by this
            ' override.
            If mCOL.Item("EX19").Capturado Then
                If Not mCOL.Item("EX19").Cap1 = 0 Then
                    mCOL.Item("EX19").Total = mCOL.Item("EX19").Cap1
                ElseIf Not mCOL.Item("EX19").Cap2 = 0 Then
                    mCOL.Item("EX19").Total = mCOL.Item("EX19").Cap2
                ElseIf Not mCOL.Item("EX19").Cap3 = 0 Then
                    mCOL.Item("EX19").Total = mCOL.Item("EX19").Cap3
                ElseIf mCOL.Item("EX19").Cap1 = 0 Then
                    mCOL.Item("EX19").Total = 0
                Else
                    mCOL.Item("EX19").Total = 0

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation pay total for concept 20 from the first available source, then adds
    ''' it, fully taxable, to PGR1.
    ''' </summary>
    Overridable Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            mCOL = mCONCEPTOS
            ' Priority is Cap1 as days times SueldoDiario, then Cap2 or Cap3 as a direct amount,
            ' then the DVAC total as days. Only the Cap1 path copies the day count into DVAC.Cap1
            ' for later use.
            If mCOL.Item("20").Cap1 <> 0 Then
                mCOL.Item("20").Total = mCOL.Item("20").Cap1 * mTRAB.SueldoDiario
                mCOL.Item("DVAC").Cap1 = mCOL.Item("20").Cap1
            ElseIf mCOL.Item("20").Cap2 <> 0 Then
                mCOL.Item("20").Total = mCOL.Item("20").Cap2
            ElseIf mCOL.Item("20").Cap3 <> 0 Then
                mCOL.Item("20").Total = mCOL.Item("20").Cap3
            ElseIf mCOL.Item("DVAC").Total > 0 Then
                mCOL.Item("20").Total = mTRAB.SueldoDiario * mCOL.Item("DVAC").Total
            End If
            ' If no source applies, Total keeps its previous value and that value is still added
            ' to PGR1.
            mCOL.Item("PGR1").Total = mCOL.Item("PGR1").Total + mCOL.Item("20").Total
            mCOL.Item("20").Exento = 0
            mCOL.Item("20").Gravado = mCOL.Item("20").Total - mCOL.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 20A from captured days or, when not captured, from the DVAC day total, all
    ''' of it taxable.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            mCOL = mCONCEPTOS
            ' When captured, Cap1 is written into DVAC.Cap1 in both branches, so a zero capture
            ' also sets DVAC.Cap1 to zero.
            If mCOL.Item("20A").Capturado = True Then
                If mCOL.Item("20A").Cap1 <> 0 Then
                    mCOL.Item("20A").Total = mCOL.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCOL.Item("DVAC").Cap1 = mCOL.Item("20A").Cap1

                Else
                    mCOL.Item("20A").Total = 0
                    mCOL.Item("DVAC").Cap1 = mCOL.Item("20A").Cap1
                End If
            Else
                ' With DVAC.Total = 6 and SueldoDiario = 400, the uncaptured total is 2400.
                mCOL.Item("20A").Total = mTRABAJADOR.SueldoDiario * mCOL.Item("DVAC").Total
            End If
            mCOL.Item("PGR1").Total = mCOL.Item("PGR1").Total + mCOL.Item("20A").Total
            mCOL.Item("20A").Exento = 0
            mCOL.Item("20A").Gravado = mCOL.Item("20A").Total - mCOL.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches to one of three vacation-premium calculations by gPARAMS02.TipoPrimaVacacional:
    ''' "P" proportional, "A" anniversary, "C" captured. Any other value leaves all concepts
    ''' untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mCOLANUAL As CLS_COLLECTION_CONCEPTOS
            Dim mCON As CLS_CONCEPTO

            Dim mTRAB As CLS_TRABAJADORc
            Dim mPeriodos As CLS_PERIODO
            mCOL = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPeriodos = mPERIODO
            mCOLANUAL = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPeriodos, mCOL, mCOLANUAL)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPeriodos, mCOL, mCOLANUAL)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPeriodos, mCOL, mCOLANUAL)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium as a share of vacation pay and splits it against an exempt cap
    ''' of 15 minimum wages, reduced by what the annual collection has already accumulated as
    ''' exempt.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mCOLANUAL As CLS_COLLECTION_CONCEPTOS
            Dim mCON As CLS_CONCEPTO

            Dim mTRAB As CLS_TRABAJADORc
            Dim mPeriodos As CLS_PERIODO
            Dim Max_Ex As Double
            mCOL = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPeriodos = mPERIODO
            mCOLANUAL = mCONCEPTOSANUALES
            Max_Ex = GetSalarioMinimo_(mTRAB, mPeriodos) * 15
            ' Captured Cap1 is days paid at 25% of SueldoDiario, Cap2 a direct amount, and Cap3 a
            ' percentage applied to the totals of concepts 20 and 20A.
            If mCOL.Item("21").Capturado = True Then
                If mCOL.Item("21").Cap1 <> 0 Then
                    mCOL.Item("21").Total = (mCOL.Item("21").Cap1 * mTRAB.SueldoDiario) * 0.25
                ElseIf mCOL.Item("21").Cap2 <> 0 Then
                    mCOL.Item("21").Total = mCOL.Item("21").Cap2
                ElseIf mCOL.Item("21").Cap3 <> 0 Then
                    mCOL.Item("21").Total = ((mCOL.Item("20").Total + mCOL.Item("20A").Total) * (mCOL.Item("21").Cap3 / 100))
                Else
                    mCOL.Item("21").Total = 0

                End If

            Else
                ' Uncaptured premium is 25% of concepts 20 plus 20A, so those must already be
                ' computed; 20 = 4000 and 20A = 0 give 1000.
                mCOL.Item("21").Total = ((mCOL.Item("20").Total + mCOL.Item("20A").Total) * 0.25)
            End If
            ' With an annual collection the cap is what remains of 15 minimum wages for the year;
            ' without one, the whole cap applies to this period.
            If Not mCOLANUAL Is Nothing Then
                Dim EX21 As Double = 0
                mCON = mCOLANUAL.Item("EX21")
                ' At the start of the year nothing has been used, so the full cap is available.
                If mPeriodos.IsAnioInicio Then
                    EX21 = Max_Ex
                Else
                    ' Cap and accumulated amount are compared through their text forms; when they
                    ' match, nothing remains exempt.
                    If Max_Ex.ToString = mCON.AcumuladoAnual.ToString Then
                        EX21 = 0
                    Else
                        EX21 = Max_Ex - mCON.AcumuladoAnual
                    End If
                End If

                ' Accumulated amounts above the cap would give a negative remainder, which is
                ' clamped to zero.
                If EX21 < 0 Then EX21 = 0
                ' With a cap of 3000 and 2500 already accumulated, 500 remains; a premium of 800
                ' then gives 500 exempt and 300 taxable, and only in this partial branch is the
                ' 300 added to PGR1.
                If EX21 > mCOL.Item("21").Total Then
                    mCOL.Item("EX21").Total = mCOL.Item("21").Total
                    mCOL.Item("21").Exento = mCOL.Item("21").Total
                    mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                ElseIf EX21 > 0 Then
                    mCOL.Item("EX21").Total = EX21
                    mCON = mCOL.Item("PGR1")
                    mCON.Total = mCON.Total + (mCOL.Item("21").Total - EX21)
                    mCOL.Item("21").Exento = EX21
                    mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento

                Else
                    ' When no exemption remains, a token 0.01 is recorded as exempt while Gravado
                    ' still equals the full total.
                    mCOL.Item("EX21").Total = 0.01
                    mCOL.Item("21").Exento = 0.01
                    mCOL.Item("21").Gravado = mCOL.Item("21").Total

                End If

            Else
                ' Without an annual collection, the exempt part is the lesser of the premium and
                ' the full cap; a zero or negative premium is recorded as fully exempt.
                If Max_Ex < mCOL.Item("21").Total And mCOL.Item("21").Total > 0 Then
                    mCOL.Item("EX21").Total = Max_Ex
                    mCOL.Item("21").Exento = Max_Ex
                    mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                Else
                    mCOL.Item("EX21").Total = mCOL.Item("21").Total
                    mCOL.Item("21").Exento = mCOL.Item("21").Total
                    mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                End If
            End If

            ' Whatever EX21 ended with, including an earlier value when no branch set it, is added
            ' to EXEN.
            mCON = mCOL.Item("EXEN")
            mCON.Total = mCON.Total + mCOL.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium only when the worker's anniversary falls inside the period's
    ''' window, using vacation days and premium percentage looked up by seniority, then splits it
    ''' against the yearly exempt cap like the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ANIVERSARIO As Boolean
        Dim FechaFin As Date
        Dim FechaAniversario As String
        Dim FechaInicio As Date
        Dim DiasAntig As Double
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCOLANUAL As CLS_COLLECTION_CONCEPTOS

        Dim mCON As CLS_CONCEPTO
        Dim DiasVac As Integer = 0
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPeriodos As CLS_PERIODO
        Dim Max_Ex As Double
        Dim PorcentajePV As Integer = 0
        Dim Fecha As Date
        Dim rows() As DataRow
        Dim Max_Ex_Proporcional As Double
        Try
            mCOL = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPeriodos = mPERIODO
            mCOLANUAL = mCONCEPTOSANUALES
            Max_Ex = GetSalarioMinimo_(mTRAB, mPeriodos) * 15

            ' The entry date falls back to FechaAlta when FechaIngreso holds Date.MinValue.
            Fecha = CDate(IIf(mTRAB.FechaIngreso = Date.MinValue, mTRAB.FechaAlta, mTRAB.FechaIngreso))


            ' In a non-leap exercise a 29 February entry date is moved to 28 February so the
            ' anniversary can be built for that year.
            If mPeriodos.IsBisiesto = False And Fecha.Day.ToString = "29" And Fecha.Month.ToString = "2" Then
                Fecha = Fecha.AddDays(-1)
            End If
            ' The anniversary is built as text in day/month/year order for the period's exercise
            ' and is compared later against Date values through implicit conversion.
            FechaAniversario = Fecha.Day.ToString & "/" & Fecha.Month.ToString & "/" & mPeriodos.Ejercicio.ToString.Trim
            ' "PA" checks the period's own dates and always allows payment; "IM" and "FM" check
            ' the whole accumulation month, built from "1" and Dias_Mes, and allow payment only in
            ' the first or last period of that month.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicio = mPeriodos.FechaInicial
                FechaFin = mPeriodos.FechaFinal
                ANIVERSARIO = True
            ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicio = CDate("1/" & mPeriodos.MesAcumula & "/" & mPeriodos.Ejercicio)
                FechaFin = CDate(mPeriodos.Dias_Mes & "/" & mPeriodos.MesAcumula & "/" & mPeriodos.Ejercicio)
                If mPeriodos.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    ANIVERSARIO = True
                End If
                If mPeriodos.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ANIVERSARIO = True
                End If
            End If
            ' The worker's own vacation days and premium percentage are defaults, used when the
            ' seniority lookup finds no row.
            DiasVac = mTRAB.f_vaca
            PorcentajePV = mTRAB.f_pvaca
            ' Payment requires the entry date to precede the window and the anniversary to fall
            ' within FechaInicio to FechaFin inclusive; otherwise concept 21 is left untouched.
            If ANIVERSARIO = True And Fecha < FechaInicio And FechaInicio <= FechaAniversario And FechaFin >= FechaAniversario Then
                ' Seniority is counted to two months before the period start, in whole years plus
                ' one. For example, 1800 days / 365 = 4.93, truncated to 4, gives seniority 5.
                DiasAntig = DateDiff(DateInterval.Day, Fecha, mPeriodos.FechaInicial.AddMonths(-2)) / 365
                DiasAntig = Decimal.Truncate(DiasAntig)
                DiasAntig = DiasAntig + 1
                ' The worker type is quoted with single quotes doubled for the DataTable.Select
                ' filter; only the first matching row is used.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & DiasAntig & "'")
                If rows.Length > 0 Then
                    DiasVac = rows(0)("dias_vacaciones")
                    PorcentajePV = rows(0)("porcentaje_prima")
                End If

                ' With 12 days, SueldoDiario 500 and 25 percent, the premium is 12 * 500 * 0.25 =
                ' 1500.
                mCOL.Item("21").Total = DiasVac * mTRAB.SueldoDiario * (PorcentajePV / 100)
                If Not mCOLANUAL Is Nothing Then
                    mCON = mCOLANUAL.Item("EX21")
                    If mPeriodos.IsAnioInicio Then
                        Max_Ex_Proporcional = Max_Ex
                    Else
                        If Max_Ex.ToString.Trim = mCON.AcumuladoAnual.ToString.Trim Then
                            Max_Ex_Proporcional = 0
                        Else
                            Max_Ex_Proporcional = Max_Ex - mCON.AcumuladoAnual
                        End If

                    End If

                    If Max_Ex_Proporcional < 0 Then Max_Ex_Proporcional = 0

                    ' Here the taxable part is not added to PGR1 in any branch.
                    If Max_Ex_Proporcional > mCOL.Item("21").Total Then
                        mCOL.Item("EX21").Total = mCOL.Item("21").Total
                        mCOL.Item("21").Exento = mCOL.Item("21").Total
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    ElseIf Max_Ex_Proporcional > 0 Then
                        mCOL.Item("EX21").Total = Max_Ex_Proporcional
                        mCOL.Item("21").Exento = Max_Ex_Proporcional
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    ElseIf Max_Ex_Proporcional = 0 Then
                        ' When the yearly cap is used up, 0.01 is recorded as exempt and the rest
                        ' as taxable.
                        mCOL.Item("EX21").Total = 0.01
                        mCOL.Item("21").Exento = 0.01
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    End If
                Else
                    If Max_Ex < mCOL.Item("21").Total And mCOL.Item("21").Total > 0 Then
                        mCOL.Item("EX21").Total = Max_Ex
                        mCOL.Item("21").Exento = Max_Ex
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento

                    Else
                        mCOL.Item("EX21").Total = mCOL.Item("21").Total
                        mCOL.Item("21").Exento = mCOL.Item("21").Total
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    End If

                End If
            End If
            ' Runs even when no anniversary applies, adding EX21's existing total to EXEN.
            mCON = mCOL.Item("EXEN")
            mCON.Total = mCON.Total + mCOL.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured premium only; when concept 21 is not captured, nothing is computed or
    ''' accumulated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            Dim mCOLANUAL As CLS_COLLECTION_CONCEPTOS
            Dim mCON As CLS_CONCEPTO

            Dim mTRAB As CLS_TRABAJADORc
            Dim mPeriodos As CLS_PERIODO
            Dim Max_Ex As Double
            Dim Ex21 As Double
            mCOL = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPeriodos = mPERIODO
            mCOLANUAL = mCONCEPTOSANUALES
            Max_Ex = GetSalarioMinimo_(mTRAB, mPeriodos) * 15
            If mCOL.Item("21").Capturado = True Then
                If mCOL.Item("21").Cap1 <> 0 Then
                    mCOL.Item("21").Total = (mCOL.Item("21").Cap1 * mTRAB.SueldoDiario) * 0.25
                ElseIf mCOL.Item("21").Cap2 <> 0 Then
                    mCOL.Item("21").Total = mCOL.Item("21").Cap2
                ElseIf mCOL.Item("21").Cap3 <> 0 Then
                    ' Cap3 is treated like Cap1, as days at 25% of the daily salary.
                    mCOL.Item("21").Total = (mCOL.Item("21").Cap3 * mTRAB.SueldoDiario) * 0.25
                End If
                If Not mCOLANUAL Is Nothing Then
                    mCON = mCOLANUAL.Item("EX21")
                    If mPeriodos.IsAnioInicio Then
                        Ex21 = Max_Ex
                    Else
                        ' Unlike the proportional method, the remaining cap is computed directly,
                        ' with no equality check, and a negative result is clamped to zero below.
                        Ex21 = Max_Ex - mCON.AcumuladoAnual
                    End If
                    If Ex21 < 0 Then Ex21 = 0
                    If Ex21 > mCOL.Item("21").Total Then
                        mCOL.Item("EX21").Total = mCOL.Item("21").Total
                        mCOL.Item("21").Exento = mCOL.Item("21").Total
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    ElseIf Ex21 > 0 Then
                        mCOL.Item("EX21").Total = Ex21
                        mCOL.Item("21").Exento = Ex21
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento

                    Else
                        mCOL.Item("EX21").Total = 0.01
                        mCOL.Item("21").Exento = 0.01
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total
                    End If

                Else
                    If Max_Ex < mCOL.Item("21").Total And mCOL.Item("21").Total > 0 Then
                        mCOL.Item("EX21").Total = Max_Ex
                        mCOL.Item("21").Exento = Max_Ex
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento
                    Else
                        mCOL.Item("EX21").Total = mCOL.Item("21").Total
                        mCOL.Item("21").Exento = mCOL.Item("21").Total
                        mCOL.Item("21").Gravado = mCOL.Item("21").Total - mCOL.Item("21").Exento

                    End If
                End If
                ' EXEN is increased only inside the captured branch.
                mCON = mCOL.Item("EXEN")
                mCON.Total = mCON.Total + mCOL.Item("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function


End Class
