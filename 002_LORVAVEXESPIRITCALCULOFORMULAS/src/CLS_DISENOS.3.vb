' Computes a worker's payroll perceptions for one period: Sunday premium, vacations, vacation
' premium by one of three methods, productivity bonus, other perceptions and year-end bonus. Each
' method reads captured values (Capturado, Cap1 to Cap3) and the worker's daily wage, then writes
' Total, Exento and Gravado into the shared concept collection under string keys. Exempt parts
' also go into the matching EX item, which is added into EXEN, and taxable excess is added into
' PGR1 or PGR2. The global gPARAMS02 supplies factors, exclusion lists and the vacation premium
' method. Order matters: the proportional vacation premium reads items 20 and 20A, so vacation pay
' must be computed first.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DISENOS

    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Sunday premium. Cap3 takes precedence, then Cap2, then Cap1. The exempt part is capped at
    ''' one minimum wage per Sunday counted, and any excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Days in force minus absences. The result is only tested against zero, so
                        ' a period with every day absent skips the calculation.
                        Dim mDIAS As Double = .Item("DVIG").Total - .Item("DAUS").Total
                        Dim mSMG As Double
                        If mDIAS <> 0 Then
                            ' Capturado alone enters this block, but if all three captures are
                            ' zero no branch assigns a value, and only the EXEN accumulation below
                            ' runs.
                            If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then

                                '---- NOMINAR
                                If .Item("19").Cap3 <> 0 Then
                                    ' Cap3 is an explicit factor. Example: Cap2 = 2 Sundays, wage
                                    ' 300, Cap3 = 0.25 gives 150. With a minimum wage of 100 the
                                    ' cap is 200, so all 150 is exempt.
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19").Cap3
                                    mSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    ' Example of excess: a total of 250 against a cap of 200 puts
                                    ' 200 in EX19 and Exento, adds 50 to PGR1 and leaves 50 as
                                    ' Gravado.
                                    If .Item("19").Total > mSMG * .Item("19").Cap2 Then
                                        .Item("EX19").Total = mSMG * .Item("19").Cap2
                                        .Item("PGR1").Total += (.Item("19").Total - (mSMG * .Item("19").Cap2))
                                        .Item("19").Exento = mSMG * .Item("19").Cap2
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If

                                ElseIf .Item("19").Cap2 <> 0 Then
                                    ' Same calculation as above, but the factor comes from the
                                    ' global PrimaDominical parameter instead of Cap3.
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    mSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > mSMG * .Item("19").Cap2 Then
                                        .Item("EX19").Total = mSMG * .Item("19").Cap2
                                        .Item("PGR1").Total += (.Item("19").Total - (mSMG * .Item("19").Cap2))
                                        .Item("19").Exento = mSMG * .Item("19").Cap2
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If

                                ElseIf .Item("19").Cap1 <> 0 Then
                                    '-- Verificar si aplica para este Trabajador
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                                        ' Exit Function here skips the EXEN accumulation at the
                                        ' end of the method, so excluded workers add nothing from
                                        ' EX19.
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                        Exit Function
                                    End If
                                    ' A worker whose first or second rest day is Sunday gets no
                                    ' premium. The text is compared exactly as written after
                                    ' trimming.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        Exit Function
                                    End If
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    mSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > mSMG * .Item("19").Cap1 Then
                                        .Item("EX19").Total = mSMG * .Item("19").Cap1
                                        .Item("PGR1").Total += (.Item("19").Total - (mSMG * .Item("19").Cap1))
                                        .Item("19").Exento = mSMG * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If

                            End If
                        End If
                        ' Runs on every path that does not exit early and adds whatever EX19
                        ' currently holds, even if this call did not set it.
                        .Item("EXEN").Total += .Item("EX19").Total
                    End With
                End With
            End With

        Catch ex As Exception
            ' Exceptions are shown in a message box and swallowed, so the caller continues with
            ' whatever values were already written.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation pay. A captured Cap1 is treated as days and a captured Cap2 as an amount. Without a
    ''' capture, the days come from DVAC. The result is always fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC.Cap1 so other calculations see
                            ' the same day count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If nothing is captured and DVAC has no days, Total keeps its previous
                        ' value.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                            ' Stores the day count in Cap1. The proportional vacation premium
                            ' later sums 20.Cap1 and 20A.Cap1.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium entry point. Captured values are handled here with a flat cap of 15 minimum
    ''' wages. Otherwise it dispatches on TipoPrimaVacacional: "P" is proportional, "A" is
    ''' anniversary, "C" is captured. Any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Exemption cap is 15 minimum wages. Example: a minimum wage of 100 gives
                        ' 1500.
                        Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                ' Cap1 is days and f_pvaca is a percentage. Example: 6 days × 300
                                ' × 25 / 100 = 450.
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            Else
                                If .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                            End If

                            ' A zero total leaves EX21 and Exento untouched. This captured path
                            ' adds neither EX21 to EXEN nor any excess to PGR1.
                            If .Item("21").Total <> 0 Then
                                ' Example: 450 is below a cap of 1500, so it is fully exempt. A
                                ' total of 2000 would give 1500 exempt and 500 taxable.
                                If mSMG > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = mSMG
                                    .Item("21").Exento = mSMG
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else

                            ' Each called method adds EX21 into EXEN itself.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                If gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Else
                                    If gPARAMS02.TipoPrimaVacacional = "C" Then
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Exit Function
                                    End If
                                End If
                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Proportional vacation premium, computed as a percentage of this period's vacation pay (items
    ''' 20 and 20A). When the annual collection is given, the exemption is limited to what remains
    ''' of the yearly 15-minimum-wage cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        Dim mExentoACUM As Double

                        '=============================================================================
                        'p_21_PRIMA_VACACIONAL_PROPORCIONAL_()
                        '=============================================================================
                        If .Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            Else
                                If .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    If .Item("21").Cap3 <> 0 Then
                                        ' Cap3 is a percentage applied to vacation pay already
                                        ' computed in items 20 and 20A.
                                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                    Else
                                        .Item("21").Total = 0
                                    End If
                                End If
                            End If
                        Else

                            ' Example: vacation pay of 1800 plus 0 at 25% gives 450. The combined
                            ' vacation days are recorded in Cap1.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)

                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                        End If

                        ' The remaining exemption is the full cap at the start of the year.
                        ' Otherwise it is the cap minus EX21 already accumulated this year.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    mExentoACUM = mSMG
                                Else
                                    ' Compares the text forms of the two values. Equal text means
                                    ' the cap is used up, so nothing remains.
                                    If mSMG.ToString = .AcumuladoAnual.ToString Then
                                        mExentoACUM = 0
                                    Else
                                        ' Example: a cap of 1500 with 1200 accumulated leaves 300.
                                        mExentoACUM = mSMG - .AcumuladoAnual
                                    End If
                                End If
                            End With

                            ' Accumulation beyond the cap would give a negative remainder, so it
                            ' is clamped to zero.
                            If mExentoACUM < 0 Then mExentoACUM = 0


                            ' Continuing the example: a total of 450 against 300 remaining gives
                            ' EX21 = 300, adds 150 to PGR1 and leaves 150 as Gravado.
                            If mExentoACUM > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If mExentoACUM > 0 Then
                                    .Item("EX21").Total = mExentoACUM
                                    .Item("PGR1").Total += (.Item("21").Total - mExentoACUM)
                                    .Item("21").Exento = mExentoACUM
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' With nothing remaining, 0.01 is recorded as exempt and the
                                    ' whole total is left as Gravado. Nothing is added to PGR1 on
                                    ' this path.
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total
                                End If
                            End If

                        Else

                            ' Without annual data the 15-minimum-wage cap applies to this period
                            ' alone.
                            If mSMG > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mSMG
                                .Item("PGR1").Total += (.Item("21").Total - mSMG)
                                .Item("21").Exento = mSMG
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                        ' Every path that does not throw adds EX21 into EXEN.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Anniversary vacation premium. It pays only when the worker's hire anniversary in the current
    ''' exercise falls inside the chosen window, and only for workers hired before that window
    ''' starts. The window depends on Frecuencia_PrimaVac. With "PA" it is the period's own dates.
    ''' With "IM" or "FM" it is the whole MesAcumula month, but only in that month's first or last
    ''' period respectively.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mDATEDIF As Double = 0
            Dim mFECHAMENOSUNMES As String
            Dim mFECHA As Date
            Dim mFECHA00 As Date
            Dim mFECHA01 As Date
            Dim mBETWEEN As Boolean = False
            Dim mPRIMAVAC As Integer = 0
            Dim mPRIMAVACPOR As Integer = 0

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        Dim mEXENACUM As Double
                        ' Uses FechaAlta when FechaIngreso holds the default date.
                        mFECHA = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' In a non-leap exercise, a 29 February hire date moves to the 28th so the
                        ' anniversary date can be built.
                        If Not .IsBisiesto And mFECHA.Day.ToString = "29" And _
                           mFECHA.Month.ToString = "2" Then
                            mFECHA = mFECHA.AddDays(-1)
                        End If
                        ' The anniversary is held as day/month/exercise text. The comparisons
                        ' below convert it implicitly to Date under the current culture, which
                        ' must read the day first.
                        mFECHAMENOSUNMES = CStr(mFECHA.Day.ToString & "/" & mFECHA.Month.ToString & "/" & (.Ejercicio.ToString.Trim))
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            mFECHA00 = .FechaInicial
                            mFECHA01 = .FechaFinal
                            mBETWEEN = True
                        End If
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            mFECHA00 = CDate("1" & "/" & .MesAcumula & "/" & .Ejercicio)
                            ' Dias_Mes is used as the last day of MesAcumula.
                            mFECHA01 = CDate(.Dias_Mes & "/" & .MesAcumula & "/" & .Ejercicio)
                            If .IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                mBETWEEN = True
                            End If
                            If .IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mBETWEEN = True
                            End If
                        End If
                        mPRIMAVAC = mTRABAJADOR.f_vaca
                        mPRIMAVACPOR = mTRABAJADOR.f_pvaca
                        ' If the frequency is not one of the three codes, or this is not the right
                        ' period of the month, nothing is computed here but EXEN is still updated
                        ' at the end.
                        If mBETWEEN = True And (mFECHA < mFECHA00 And mFECHA00 <= mFECHAMENOSUNMES And mFECHA01 >= mFECHAMENOSUNMES) Then

                            With mCONCEPTOS
                                mDATEDIF = DateDiff(DateInterval.Day, mFECHA, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                mDATEDIF = CDbl(Decimal.Truncate(CDec(mDATEDIF)))
                                mDATEDIF += 1
                                ' Premium = f_vaca days × daily wage × f_pvaca%. Example: 12 × 300
                                ' × 25 / 100 = 900. The day count is kept in Cap1.
                                .Item("21").Total = (mPRIMAVAC * mTRABAJADOR.SueldoDiario) * (mPRIMAVACPOR / 100)
                                .Item("21").Cap1 = mPRIMAVAC

                                ' For company key "009" the premium is turned into a daily amount
                                ' in Cap3 (total / 365) and multiplied by a day count limited to
                                ' 365.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365 ' diarias
                                    Dim mANOS As Integer = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(mPERIODO.Ejercicio, mFECHA.Month, mFECHA.Day)) And _
                                                           mPERIODO.FechaFinal >= New Date(mPERIODO.Ejercicio, mFECHA.Month, mFECHA.Day)
                                    If mANOS > 365 Then mANOS = 365
                                    .Item("21").Total = .Item("21").Cap3 * mANOS
                                End If

                                ' Same remaining-annual-cap logic as the proportional method, but
                                ' on this path the taxable excess is not added to PGR1.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    With mCONCEPTOSANUALES.Item("EX21")
                                        If mPERIODO.IsAnioInicio = True Then
                                            mEXENACUM = mSMG
                                        Else
                                            If mSMG.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                                mEXENACUM = 0
                                            Else
                                                mEXENACUM = mSMG - .AcumuladoAnual
                                            End If
                                        End If
                                    End With
                                    If mEXENACUM < 0 Then mEXENACUM = 0

                                    If mEXENACUM > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        If mEXENACUM > 0 Then
                                            .Item("EX21").Total = mEXENACUM
                                            .Item("21").Exento = mEXENACUM
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        Else
                                            ' After the clamp above this is the only remaining
                                            ' case. It records 0.01 as exempt and the rest as
                                            ' Gravado.
                                            If mEXENACUM = 0 Then
                                                .Item("EX21").Total = 0.01
                                                .Item("21").Exento = 0.01
                                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without annual data the per-period cap applies and the
                                    ' excess goes to PGR1.
                                    If mSMG > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = mSMG
                                        .Item("PGR1").Total += (.Item("21").Total - mSMG)
                                        .Item("21").Exento = mSMG
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End With
                        End If
                    End With
                End With
            End With
            ' Placed outside the With blocks, so it runs even when no premium was due in this
            ' period.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium from captured values. Cap1 days with a Cap2 percentage, or else Cap3 as an
    ''' amount. If neither Capturado nor Cap3 is set, Total keeps its prior value. The exemption
    ''' uses the remaining annual cap, and the excess is not added to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        Dim mEXEN As Double

                        '=========================================
                        'p_21_PRIMA_VACACIONAL_CAPTURADA_
                        '=========================================

                        If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then

                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                ' Example: 6 days × 300 × 25 / 100 = 450. This requires both Cap1
                                ' and Cap2 to be nonzero.
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                            Else
                                ' If Capturado is set but Cap3 is zero, this sets Total to 0.
                                .Item("21").Total = .Item("21").Cap3
                            End If

                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    mEXEN = mSMG
                                Else
                                    ' The remaining cap is computed numerically here.
                                    ' Over-accumulation is clamped below.
                                    mEXEN = mSMG - .AcumuladoAnual
                                End If
                            End With

                            If mEXEN < 0 Then mEXEN = 0

                            If mEXEN > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mEXEN
                                .Item("21").Exento = mEXEN
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            If mSMG > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mSMG
                                .Item("21").Exento = mSMG
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Productivity bonus. When captured, Cap1 is the amount, and the result is always fully
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                If .Item("22").Capturado = True Then
                    .Item("22").Total = .Item("22").Cap1
                End If

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Other perceptions. Same rule as the productivity bonus: a captured Cap1 is the amount and
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Year-end bonus. Cap1 is days × daily wage, or a captured Cap2 is an amount. The exemption is
    ''' 30 zone minimum wages per year, less EX30 already accumulated, and the excess goes to PGR2.
    ''' mANUALES must not be Nothing, or the exception handler shows an error.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0

                    End If
                End If
            Else
                ' Without a capture, Cap1 is still read as days, so an empty Cap1 gives a zero
                ' total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Example: a zone minimum wage of 100 gives 3000. With 1000 already accumulated, 2000
            ' remains.
            Dim mEXENTO_ACUM As Double = gPARAMS02.SalarioMinimoZona * 30

            mEXENTO_ACUM -= mANUALES.Item("EX30").AcumuladoAnual

            mEXENTO_ACUM = IIf(mEXENTO_ACUM < 0, 0, mEXENTO_ACUM)

            ' When the yearly cap is used up, 0.01 is kept as the exempt limit. Any larger total
            ' then sends all but 0.01 to PGR2.
            If mEXENTO_ACUM = 0 Then mEXENTO_ACUM = 0.01
            ' Continuing the example: a total of 4500 against 2000 gives EX30 = 2000 and adds 2500
            ' to PGR2.
            If mCONCEPTOS.Item("30").Total > mEXENTO_ACUM Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO_ACUM
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO_ACUM
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' EX30 equals Total in this branch, so this adds zero to PGR2.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
