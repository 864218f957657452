' Computes the pay lines ("perceptions") of one worker for one payroll period, with one method per
' concept code. Each method reads a concept's captured inputs (Cap1, Cap2, Cap3, Capturado) from
' the mCONCEPTOS collection and writes its Total, Exento and Gravado back into that same
' collection. The methods also add to running totals kept in that collection: the taxable part
' goes into PGR1, and exempt parts go through an EX-prefixed concept into EXEN, so each call adds
' to them rather than overwriting them. The Sunday and vacation premiums cap their exemption at a
' multiple of GetSalarioMinimo_, and the vacation premium can optionally measure that cap against
' an annual accumulated figure. Vacation concepts 20 and 20A share day counts through DVAC, and
' the proportional vacation premium reads their Totals, so both must be computed first; exceptions
' are shown in a message box and are not rethrown.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
#End Region
Partial Public Class CLS_WELMEDEX

#Region "PERCEPCIONES"

#Region "P_19"
    ''' <summary>
    ''' Sunday premium: days × daily wage × gPARAMS02.PrimaDominical, with an exempt part capped at
    ''' one minimum wage per Sunday and the rest added to PGR1. Cap2 wins over Cap1, and only the
    ''' Cap1 route applies the exclusion lists and the rest-day check. The function's return value
    ''' is never assigned; its results live in mCONCEPTOS.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mDOMINGO As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' VB Or evaluates all three operands. When Capturado is True but both
                        ' counts are zero, neither inner branch runs, and Total and EX19 keep the
                        ' values they already had.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ' Minimum wage per Sunday; the exemption limit is this value times
                                ' the number of Sundays. Example: Cap2 = 2, SueldoDiario = 2000
                                ' and PrimaDominical = 0.25 give a Total of 1000. With a minimum
                                ' wage of 200 the limit is 400, so EX19 and Exento are 400, PGR1
                                ' grows by 600 and Gravado is 600.
                                mDOMINGO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                If .Item("19").Total > (mDOMINGO * .Item("19").Cap2) Then
                                    .Item("EX19").Total = mDOMINGO * .Item("19").Cap2
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mDOMINGO * .Item("19").Cap2))
                                    .Item("19").Exento = mDOMINGO * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    ' Total within the limit: all of it is exempt, Gravado is 0
                                    ' and PGR1 is untouched. For example, SueldoDiario 500 gives a
                                    ' Total of 250 for two Sundays, which is under the 400 limit.
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' InStr returns the 1-based position of the trimmed key inside
                                    ' the parameter string, and any non-zero position converts to
                                    ' True. So a worker type, department or position found
                                    ' anywhere in the list, even as part of a longer key, gets no
                                    ' premium. Exiting here also skips the EXEN accumulation at
                                    ' the end and leaves Total untouched.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function

                                    ' A worker whose first or second rest day is Sunday gets no
                                    ' Sunday premium; the trimmed text is compared with "DOMINGO"
                                    ' for equality.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                    ' Same calculation and exempt/taxable split as the Cap2 route
                                    ' above, using Cap1 as the number of Sundays.
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    mDOMINGO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > (mDOMINGO * .Item("19").Cap1) Then
                                        .Item("EX19").Total = mDOMINGO * .Item("19").Cap1
                                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mDOMINGO * .Item("19").Cap1))
                                        .Item("19").Exento = mDOMINGO * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If


                                End If
                            End If
                        End If

                        ' Runs whether or not the premium was computed, adding whatever EX19
                        ' currently holds to the running exempt total EXEN. It is not reached
                        ' after any Exit Function above.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported to the user and swallowed, so fields written before the failure
            ' keep their new values and control returns normally to the caller.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_20"
    ''' <summary>
    ''' Vacation pay is a day count times SueldoDiario; it is fully taxable and added to PGR1. The
    ''' day count is the first non-zero of Cap1, Cap2 and Cap3, or else DVAC.Total when positive. If
    ''' none applies, Total keeps its earlier value and is still added to PGR1. Example: Cap1 = 6
    ''' and SueldoDiario = 500 give a Total of 3000 and a Gravado of 3000.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only a Cap1 count is copied to DVAC.Cap1; Cap2 and Cap3 counts are not
                        ' recorded there.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' Fallback when nothing was captured: DVAC.Total is used as the number of
                    ' vacation days. The count is written back to Cap1 so
                    ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ can sum 20.Cap1 and 20A.Cap1.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    ' PGR1 is accumulated, not set, so calling this method twice in the same run
                    ' adds the vacation pay twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total

                    ' Vacation pay has no exempt part, so Gravado equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_20_A"
    ''' <summary>
    ''' Unused vacation days paid out. When Capturado is set, Cap1 days × SueldoDiario is paid (zero
    ''' days gives zero) and the count is mirrored into DVAC.Cap1. Otherwise the day count comes
    ''' from DVAC.Total and is stored in Cap1. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' Cap1 is zero on this branch, so DVAC.Cap1 is set to zero.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else

                    ' Not captured: pays DVAC.Total days, the same source p_20_VACACIONES_ uses as
                    ' its last fallback, so both concepts can pay the same days when neither was
                    ' captured. Example: DVAC.Total = 4 and SueldoDiario = 500 give 2000.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total

                End If


                ' As with concept 20, the total is added to PGR1 on every call.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_21"
    ''' <summary>
    ''' Vacation premium dispatcher. A captured premium is computed here directly as Cap1 days ×
    ''' SueldoDiario × the f_pvaca percent and made fully exempt through EX21. That path does not
    ''' set Exento or Gravado, add to PGR1 or update EXEN. Otherwise gPARAMS02.TipoPrimaVacacional
    ''' picks the proportional ("P"), anniversary ("A") or captured ("C") method, and any other
    ''' value computes nothing. Example: Cap1 = 12, SueldoDiario = 500 and f_pvaca = 25 give 1500.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Then
                                ' f_pvaca is treated as a percentage, so 25 means 25 percent.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                ' Capturado is False on this route too, so the captured method
                                ' skips its capture block and only splits whatever Total concept
                                ' 21 already holds.
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

#Region "P_21 PROPORCIONAL"
    ''' <summary>
    ''' Premium proportional to the vacation pay of concepts 20 and 20A, which must therefore
    ''' already be computed for this period. The exemption limit is 15 minimum wages. It is applied
    ''' either against what EX21 has already accumulated in the year, when mCONCEPTOSANUALES is
    ''' given, or as a flat limit per period. The excess goes to PGR1, and the exempt part goes to
    ''' EX21 and EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOEX21 As CLS_CONCEPTO
                            ' Exemption limit is 15 times the minimum wage, for example 200 × 15 =
                            ' 3000.
                            Dim mSalarioVacaciones As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            ' When reached through p_21_PRIMA_VACACIONAL_ this is always False, so
                            ' these options serve direct callers. Cap1 is days at the f_pvaca
                            ' percent, Cap2 is a fixed amount, and Cap3 is a percentage of the
                            ' vacation pay of 20 plus 20A.
                            If mCONCEPTOS.Item("21").Capturado Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If


                            Else
                                ' Example: 20.Total 3000 and 20A.Total 1000 with f_pvaca 25 give
                                ' 1000. Cap1 records the combined day count of both concepts.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            If mCONCEPTOSANUALES IsNot Nothing Then

                                ' The leading dot binds to the innermost With, mCONCEPTOSANUALES,
                                ' so this is the annual EX21 concept and AcumuladoAnual is the
                                ' exemption already granted earlier in the year.
                                mCONCEPTOEX21 = .Item("EX21")

                                Dim mImpEx As Double
                                ' At the start of the year the full limit is available; otherwise
                                ' only what remains after earlier periods. Example: a limit of
                                ' 3000 with 2000 already accumulated leaves 1000.
                                If mPERIODO.IsAnioInicio Then
                                    mImpEx = mSalarioVacaciones
                                Else
                                    mImpEx = mSalarioVacaciones - mCONCEPTOEX21.AcumuladoAnual
                                End If

                                ' Once the annual limit is used up the difference goes negative.
                                ' Clamping keeps EX21 from going negative and keeps PGR1 from
                                ' receiving more than the premium itself.
                                If mImpEx < 0 Then mImpEx = 0

                                ' If the remaining limit equals the premium, the other branch runs
                                ' and gives the same split, adding zero to PGR1. Example: 1000
                                ' remaining and a premium of 800 make all 800 exempt.
                                If mImpEx > mCONCEPTOS.Item("21").Total Then 'SI LO ACUMULADO EN EL EX21 ANUAL ES IGUAL AL CONCEPTO VACACIONES ENTONCES NO TIENE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' Premium at or above the remaining limit: only the remainder
                                    ' is exempt. Example: 1000 remaining and a premium of 1500
                                    ' give EX21 1000, PGR1 +500 and Gravado 500.
                                    mCONCEPTOS.Item("EX21").Total = mImpEx
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mImpEx)
                                    mCONCEPTOS.Item("21").Exento = mImpEx
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            Else
                                ' No annual data, so the flat 15-minimum-wage limit applies to
                                ' this period alone. Example: a limit of 3000 and a premium of
                                ' 3500 give EX21 3000 and 500 taxable.
                                If mSalarioVacaciones < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mSalarioVacaciones
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSalarioVacaciones)
                                    mCONCEPTOS.Item("21").Exento = mSalarioVacaciones
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' Adds the period's EX21 to the running exempt total; an exception
                            ' raised above skips this line.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_21 ANIVERSARIO"
    ''' <summary>
    ''' Premium paid in the period that contains the hire anniversary: f_vaca days × SueldoDiario ×
    ''' the f_pvaca percent. It uses the same 15-minimum-wage exemption split as the proportional
    ''' method. If the hire date is 29 February and the current year is not a leap year, New Date
    ''' throws, and the Catch reports it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mAños As Double = 0
                            Dim mFechaAlta As Date
                            Dim mCONCEPTOEX21 As CLS_CONCEPTO
                            Dim mSalarioVacaciones As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            ' FechaIngreso is preferred, and an unset (default) date falls back to
                            ' FechaAlta. IIf evaluates both arguments and returns Object, which is
                            ' converted back to Date.
                            mFechaAlta = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            Dim mDiasVac As Integer = 0
                            Dim mPorcVac As Integer = 0

                            ' Storing into Integer rounds any fractional day count or percentage.
                            ' mPorcVac / 100 then uses floating-point division, so 25 gives 0.25.
                            mDiasVac = mTRABAJADOR.f_vaca
                            mPorcVac = mTRABAJADOR.f_pvaca

                            ' Pays only when the hire anniversary falls inside this period and the
                            ' hire date is before the period starts. The anniversary is built as a
                            ' date from the hire month and day in the current calendar year, not
                            ' the period's year, whatever the culture.
                            If mFechaAlta < mPERIODO.FechaInicial And _
                            mPERIODO.FechaInicial <= New Date(Date.Now.Year, mFechaAlta.Month, mFechaAlta.Day) And _
                            mPERIODO.FechaFinal >= New Date(Date.Now.Year, mFechaAlta.Month, mFechaAlta.Day) Then


                                mAños = DateDiff(DateInterval.Day, mFechaAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                mAños = Decimal.Truncate(mAños)


                                mAños = mAños + 1

                                ' Example: f_vaca 12, SueldoDiario 500 and f_pvaca 25 give 1500,
                                ' and Cap1 records the 12 days.
                                mCONCEPTOS.Item("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (mPorcVac / 100)
                                mCONCEPTOS.Item("21").Cap1 = mDiasVac

                                If mCONCEPTOSANUALES IsNot Nothing Then

                                    ' As in the proportional method, this reads EX21 from
                                    ' mCONCEPTOSANUALES, the innermost With.
                                    mCONCEPTOEX21 = .Item("EX21")

                                    Dim mImpEx As Double
                                    If mPERIODO.IsAnioInicio Then
                                        mImpEx = mSalarioVacaciones
                                    Else
                                        mImpEx = mSalarioVacaciones - mCONCEPTOEX21.AcumuladoAnual
                                    End If

                                    ' Same clamp and split as the proportional method: the unused
                                    ' annual limit is exempt and any excess is added to PGR1.
                                    If mImpEx < 0 Then mImpEx = 0

                                    If mImpEx > mCONCEPTOS.Item("21").Total Then 'SI LO ACUMULADO EN EL EX21 ANUAL ES IGUAL AL CONCEPTO VACACIONES ENTONCES NO TIENE EXENTO
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mImpEx
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mImpEx)
                                        mCONCEPTOS.Item("21").Exento = mImpEx
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If
                                Else
                                    ' Flat per-period limit used when no annual collection is
                                    ' supplied.
                                    If mSalarioVacaciones < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mSalarioVacaciones
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSalarioVacaciones)
                                        mCONCEPTOS.Item("21").Exento = mSalarioVacaciones
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If

                            ' Runs even when the anniversary test failed, so the EX21 value left
                            ' from earlier is added to EXEN.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_21 CAPTURADA"
    ''' <summary>
    ''' Premium taken from captured values: Cap1 days × SueldoDiario × the Cap2 percent when both
    ''' are non-zero, otherwise Cap3 as a fixed amount. Without a capture, or with none of these
    ''' set, Total keeps its existing value. The exemption split then runs the same way as in the
    ''' proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim mCONCEPTOEX21 As CLS_CONCEPTO
                            Dim mSalarioVacaciones As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            If mCONCEPTOS.Item("21").Capturado Then
                                ' AndAlso requires both the days and the percentage; with only one
                                ' of them set, the Cap3 amount is used if present. Example: Cap1
                                ' 12, Cap2 25 and SueldoDiario 500 give 1500.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If

                            End If

                            If mCONCEPTOSANUALES IsNot Nothing Then

                                ' Reads the annual EX21 through the innermost With, on
                                ' mCONCEPTOSANUALES.
                                mCONCEPTOEX21 = .Item("EX21")

                                Dim mImpEx As Double
                                If mPERIODO.IsAnioInicio Then
                                    mImpEx = mSalarioVacaciones
                                Else
                                    mImpEx = mSalarioVacaciones - mCONCEPTOEX21.AcumuladoAnual
                                End If

                                If mImpEx < 0 Then mImpEx = 0

                                ' With the remaining annual limit above the premium, everything is
                                ' exempt; otherwise the remaining limit is exempt and the excess
                                ' goes to PGR1.
                                If mImpEx > mCONCEPTOS.Item("21").Total Then 'SI LO ACUMULADO EN EL EX21 ANUAL ES IGUAL AL CONCEPTO VACACIONES ENTONCES NO TIENE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mImpEx
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mImpEx)
                                    mCONCEPTOS.Item("21").Exento = mImpEx
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            Else
                                ' Without annual data, each period gets the full 15-minimum-wage
                                ' limit.
                                If mSalarioVacaciones < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mSalarioVacaciones
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSalarioVacaciones)
                                    mCONCEPTOS.Item("21").Exento = mSalarioVacaciones
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' Adds this period's exempt premium to EXEN.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "P_22"
    ''' <summary>
    ''' Productivity bonus, taken as a fixed amount from the first non-zero of Cap1, Cap2 and Cap3.
    ''' With all three zero, Total keeps its earlier value. The whole amount is taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' Adds to PGR1, so each call adds the total again.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_23"
    ''' <summary>
    ''' Compensation with two inputs: Cap1 is a fixed amount for the period, while Cap2 is divided
    ''' by 30 and multiplied by the days in DNOM. Example: Cap2 3000 with DNOM 15 gives 1500. There
    ''' is no Cap3 option, and all of the amount is taxable.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' DNOM.Total must be set before this runs; a zero DNOM gives zero
                    ' compensation.
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total


                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_24"
    ''' <summary>
    ''' Fixed fund amount from the first non-zero captured field, fully taxable and added to PGR1.
    ''' Total is left as is when nothing is captured.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_25"
    ''' <summary>
    ''' Incentive: the first non-zero of Cap1, Cap2 and Cap3 as a fixed amount, fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_27"
    ''' <summary>
    ''' Rent aid paid only in a period flagged IsMesFin, as the first non-zero captured amount. In
    ''' every other period Total is reset to zero and nothing reaches PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Resetting first means a value from a previous calculation never carries
                    ' over, unlike the other fixed-amount concepts here.
                    mCONCEPTOS.Item("27").Total = 0
                    If .IsMesFin Then
                        If mCONCEPTOS.Item("27").Cap1 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1
                        ElseIf mCONCEPTOS.Item("27").Cap2 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap2
                        ElseIf mCONCEPTOS.Item("27").Cap3 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap3
                        End If
                    End If
                    ' Runs in every period; outside month-end it adds zero.
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("27").Total

                    mCONCEPTOS.Item("27").Exento = 0
                    mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_28"
    ''' <summary>
    ''' Interest: the first non-zero captured amount, with no exempt part, added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_29"
    ''' <summary>
    ''' Other perceptions follow the same fixed-amount rule as the concepts above: fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
