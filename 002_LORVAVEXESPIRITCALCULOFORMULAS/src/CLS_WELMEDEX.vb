' Computes the payroll amounts for one worker in one period, writing each concept's Total, Exento
' and Gravado into the shared mCONCEPTOS collection, keyed by codes such as "01", "02A" or "DNOM".
' Most methods follow one pattern. When a concept was captured, Cap1 counts days that are
' multiplied by the daily salary, and Cap2 or Cap3 are taken as ready amounts. When it was not
' captured, the day count is read from a counter entry. Several methods write counters or the
' running "PGR1" sum that other concepts read, so the order of calls over the collection matters.
' Any exception is shown in a message box and ends that method, which can leave a concept half
' updated.
Option Strict Off
Option Explicit On

Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO


    Private OPERACION As String

    ''' <summary>
    ''' Base salary concept "01". A captured Cap1 is a day count, a captured Cap2 is a fixed amount,
    ''' and otherwise the days come from "DNOM" or "DVIG". When the worker had a salary movement
    ''' inside the period, the days are split between the new and the previous daily salary.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' In the captured path, Cap1 takes priority over Cap2. When both are zero, the
                ' concept is forced to 0, so stale totals are not carried forward.
                If .Item("01").Capturado Then
                    ' The captured day count replaces the "DNOM" total, which the seventh-day
                    ' concept later adds to. For example, 15 days at a daily salary of 300 gives
                    ' 4500.
                    If .Item("01").Cap1 <> 0 Then
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ' Cap2 is taken as the amount itself, with no multiplication and no change to
                    ' "DNOM".
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    ' The global parameter chooses the day source: "DNOM" when PagoVigencia is
                    ' "NO", and "DVIG" for any other value. Cap1 records the chosen days so the
                    ' same field means days in both paths.
                    If gParams02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DNOM").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If

                    ' A movement inside the period dates skips the Cap1 product and prices the
                    ' days with two salaries instead. The split always measures the period by
                    ' "DVIG", whatever PagoVigencia chose above.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        Dim DsinConfianza As Integer = 0
                        Dim SueldoActual As Double
                        Dim SueldoAnterior As Double

                        ' One day is taken off the days at the new salary only when all five
                        ' conditions hold: a "QUINCENAL" period of 16 days, factor category "C",
                        ' PagoConfianza on, and a month-end period. Because the same day count is
                        ' subtracted from the DVIG span on the next line, that day moves to the
                        ' previous salary rather than being dropped.
                        If mPERIODO.Categoria = "QUINCENAL" And mPERIODO.Dias = 16 _
                        And mTRABAJADOR.CategoriaFactor = "C" And gParams02.PagoConfianza = True _
                        And mPERIODO.IsMesFin Then DsinConfianza = 1

                        ' Worked example with DVIG 15, DiasMovimiento 5, new salary 320 and old
                        ' salary 300, with no adjustment. The new salary gives 320*5 = 1600, the
                        ' old one gives 300*(15-5) = 3000, and the total is 4600. With the 16-day
                        ' adjustment and DVIG 16, it becomes 320*4 + 300*12 = 4880.
                        SueldoActual = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - DsinConfianza)
                        SueldoAnterior = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - DsinConfianza))

                        .Item("01").Total = SueldoActual + SueldoAnterior
                    Else
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If

                ' This concept has no exempt part, so the whole Total is taxable.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' The salary is added to the "PGR1" running sum in every path. Whatever "PGR1"
                ' held before this call is kept and increased, not replaced.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
            End With
        Catch ex As Exception
            ' The error is only displayed and the function returns Nothing. Callers get no signal,
            ' and the concept keeps whatever was written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept "02" is priced from days at the daily salary. Its captured days update
    ''' the shared "DNOM" and "SEPD" counters. Unlike the salary concept, its amount is not added to
    ''' "PGR1" here.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Captured days are added to "DNOM" rather than assigned. If the captured
                    ' salary path runs after this, its assignment to "DNOM" replaces the sum.
                    ' "SEPD" Total receives the seventh-day days, for example 2 days at 300 gives
                    ' 600.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are fixed amounts used as entered. With every capture
                    ' field at zero, the Total is 0.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from "SEPD": its Cap1 when PagoVigencia is
                    ' "NO", otherwise its Total. This mirrors the day-source switch in the salary
                    ' concept.
                    If gParams02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The whole seventh-day amount is recorded as taxable.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence concept "02A" is a deduction. Days at the daily salary are stored with a
    ''' negative sign, and the day count is shared through the "DIASF" entry.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    ' Captured days are written to "DIASF" so other concepts can read them, and
                    ' the amount is negated. For example, 2 days at 300 gives -600.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 amounts are used exactly as entered, without the sign change
                    ' applied to days.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' Without a capture, "DIASF" supplies the days. Cap1 is filled from it so the
                    ' concept shows the days it was priced on, and the amount is negative.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' The deduction is fully taxable, so Gravado carries the same negative value as
                ' Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sick-leave concept "02B" follows the absence pattern with the "DINCAP" day counter. Days
    ''' reduce pay with a negative amount, while Cap2 and Cap3 amounts keep their entered sign.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, 3 captured days at 250 sets "DINCAP" to 3 and the Total to
                        ' -750.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path prices whatever "DINCAP" already holds. A zero counter
                    ' gives a zero deduction.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity-leave concept "02C" uses the absence pattern with the "DIASM" counter. It writes
    ''' "DIASM" from captured days and reads it otherwise, always producing a negative amount for
    ''' days.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite "DIASM", not add to it.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors the "DIASM" days priced on the next line.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk leave concept "02D" uses the absence pattern with the "DIAST" counter. Days become
    ''' a negative amount, and fixed Cap2 or Cap3 amounts are copied unchanged.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The "DIAST" counter is set only when days are captured. Captured fixed
                        ' amounts leave it untouched.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path reads "DIAST" for both Cap1 and the negative amount.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Permission concept "02E" uses the absence pattern with the "DIASO" counter and a negative
    ''' amount for days.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, 1 day at 400 stores 1 in "DIASO" and -400 in Total.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the "DIASO" days are priced and negated.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid-permission concept "02F" uses the absence pattern with the "DIASP" counter. Captured
    ''' or counted days reduce pay at the daily salary.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days replace the "DIASP" total before the negative amount is
                        ' computed.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path derives both Cap1 and the negative amount from "DIASP".
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lateness concept "02G" uses the absence pattern with the "DIASR" counter. Cap1 counts days,
    ''' not minutes, and is multiplied by the daily salary and negated.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, 0.5 captured at 300 gives -150, since the value is
                        ' multiplied as is.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from "DIASR".
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension concept "02H" uses the absence pattern with the "DIASS" counter, deducting days
    ''' at the daily salary.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days become the "DIASS" total that the uncaptured path below
                        ' would read.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The deduction is negative and equals the "DIASS" days times the daily
                    ' salary.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid-permission concept "02I" shares the capture pattern with the "DIASC" counter. Unlike
    ''' the absence concepts, its day amount is positive, so it adds to pay.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' For example, 2 captured days at 300 stores 2 in "DIASC" and +600 in
                        ' Total.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' Without a capture, the "DIASC" days give a positive amount.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity-permission concept "02P" only honours captured Cap1 days. Any other capture gives
    ''' 0. Without a capture, it prices the "DPXP" days, which it never writes itself.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap2 and Cap3 are ignored here. Captured days that are zero give a zero
                        ' amount.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Total = 0
                    End If
                Else
                    ' The "DPXP" total is read as the day count, and the amount is positive.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-rest concept "02J" uses the absence pattern with the "DIASX" counter and a negative
    ''' amount for days.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are stored in "DIASX", and the amount is their negative
                        ' value at the daily salary.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, "DIASX" supplies the days priced on the next line.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commission concept "03" ignores Capturado and takes the first non-zero of Cap1, Cap2 and
    ''' Cap3 as the amount. When all three are zero, the Total already on the concept is kept and
    ''' still added to "PGR1".
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' The commission is added to the running "PGR1" sum. A repeated call adds it
                ' again.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra-quarters concept "04" is computed only when captured. Cap1 units are priced by the
    ''' global CuartosExtras rate, and the Cap2 amount is then added on top.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' For example, Cap1 3 at a rate of 50 gives 150. A Cap2 of 20 then makes
                        ' it 170. When Cap1 is 0, the existing Total is kept and only Cap2 is
                        ' added.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If


                ' The amount is added to "PGR1" even when the concept was not captured, using
                ' whatever Total it already holds.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending-days concept "05" pays days not yet covered. The days come from the "DPEND" capture,
    ''' or they are derived from a hire or rehire dated in the previous period when that period paid
    ''' nothing.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' "DPEND" is cleared first, so a leftover day count never survives a call in which
                ' neither branch assigns it.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured zero leaves both "DPEND" and "05" untouched except for the reset
                    ' above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The derived case needs no perceptions in the previous period and a last
                    ' movement of "A" or "R". The movement date must also fall inside the previous
                    ' period's range, bounds included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                        (mTRABAJADOR.UltimoMovimiento = "A" Or _
                        mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days between the movement
                            ' and the start of this period. For example, a movement on the 10th
                            ' and a period starting on the 16th give 6 days, which at 300 gives
                            ' 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                                            mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If
                    End If
                End If

                ' "05" Total is added to "PGR1" even when no branch recomputed it, so a value left
                ' from earlier is counted.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Piece-work concept "06" follows the commission rule. It takes the first non-zero of Cap1,
    ''' Cap2 and Cap3 regardless of Capturado, and keeps the previous Total when all are zero.
    ''' </summary>
    Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                ' The piece-work amount is added to the running "PGR1" sum.
                .Item("PGR1").Total += .Item("06").Total

                ' The whole piece-work amount is recorded as taxable.
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
End Class
