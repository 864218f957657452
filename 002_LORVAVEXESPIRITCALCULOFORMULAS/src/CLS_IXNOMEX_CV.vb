' Computes one worker's payroll concept amounts for a period by reading and writing entries of a
' shared concepts collection keyed by code strings. Each function picks between values entered by
' the user (Cap1, then Cap2, then Cap3) and values derived from other entries or from the worker's
' daily or monthly salary. It writes Total, and sets Exento to zero so Gravado equals Total.
' Several steps add into the "PGR1" accumulator or into day counters that other steps read, so the
' order of calls and a single call per run both matter. Exceptions are caught and shown in a
' message box rather than raised, so a failed step can leave an entry half updated while the run
' goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX_CV

    Implements I_FORMULARIO


    Private OPERACION As String


    ''' <summary>
    ''' Base salary. A captured Cap1 is a day count that is paid at the daily salary. A captured
    ''' Cap2 is a ready amount. When nothing is captured, the day count comes from DVIG.Total. For
    ''' example, SueldoDiario 300 and Cap1 15 give Total 4500, set DNOM to 15, and add 4500 to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    'validamos si ya fue capturado anteriormente
                    If .Item("01").Capturado = True Then
                        'validamos si se capturo en CAP1
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, while the seventh-day step adds to it. If
                            ' that step runs before this one, its added days are overwritten.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' Entered days are multiplied by the current daily salary, so
                            ' SueldoDiario must be loaded before this call.
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            'validamos si se capturo en CAP2
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' validamos si se calculo en vigencia primero
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        End If
                    End If
                    ' With Exento fixed at zero the whole amount counts as taxable. Gravado is
                    ' still computed as Total minus Exento, so a nonzero Exento would reduce it.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = (.Item("01").Total - .Item("01").Exento)
                    ' PGR1 accumulates with +=, so it must be reset by the caller before a run;
                    ' calling this step twice for the same collection counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fees concept. A captured Cap1 is taken as the amount, otherwise the full monthly salary is
    ''' used. The result is always added to PGR1, even when it is zero.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' The monthly salary is used as is, with no proration by days in the period.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = (.Item("01A").Total - .Item("01A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When 01B is not captured there is no fallback, so Total keeps whatever value the entry
    ''' already had and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = (.Item("01B").Total - .Item("01B").Exento)
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay. Captured days in Cap1 are paid at the daily salary, added to DNOM and
    ''' stored in SEPD. Cap2 or Cap3 are taken as amounts. Uncaptured, the days come from SEPD. This
    ''' step does not add to PGR1. For example, Cap1 1 with SueldoDiario 300 gives Total 300.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS.Item("02")

                If .Capturado = True Then
                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' The addition relies on the base salary step having already set DNOM for
                        ' this run; otherwise the count grows from a stale value.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is replaced by the captured days so later reads of SEPD see
                        ' the entered count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Any value of PagoVigencia other than "NO" takes the day count from
                    ' SEPD.Total instead of SEPD.Cap1.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If


                ' The same entry as the With target is reached again by key, so both forms update
                ' one object.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = (mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absences, charged as a negative amount. Captured days in Cap1 replace DIASF and
    ''' are multiplied by the daily salary and by -1. For example, 2 days at 300 give -600. Cap2 or
    ''' Cap3 are taken with the sign the user entered.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02A")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASF, so any count placed there earlier in the
                        ' run is lost.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Without capture the count comes from DIASF.Total and is copied to Cap1, so
                    ' the entry shows the days used.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Both branches apply the same formula, so a count of 15 or more gives the
                    ' same result as a smaller one.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sickness disability, same pattern as absences with the counter DINCAP. Captured Cap1 days
    ''' overwrite DINCAP and are charged negatively at the daily salary. Cap2 and Cap3 are taken as
    ''' entered. Uncaptured, DINCAP.Total supplies the days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02B")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' For example, DINCAP 3 with SueldoDiario 250 gives -750.
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity disability, with the counter DIASM. Entered or stored days are multiplied by the
    ''' daily salary and made negative. Amounts in Cap2 or Cap3 are used as entered.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02C")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Reads DIASM.Total, so whatever filled that counter must run before this step
                    ' when nothing is captured.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk disability, with the counter DIAST and the same rules: Cap1 days overwrite DIAST
    ''' and are charged negatively, Cap2 and Cap3 are direct amounts, and when nothing is captured
    ''' the days come from DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02D")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Solidarity leave, using the counter DIASO. Days are paid as a negative amount at the daily
    ''' salary; captured Cap1 replaces the counter first.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02E")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Leave without pay, with the counter DIASP. For example, 1 day at 400 gives -400. Cap2 and
    ''' Cap3 bypass the day calculation.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02F")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late arrivals, with DIASR as a counter that is multiplied by the full daily salary and
    ''' negated. A fractional count such as 0.5 at 300 gives -150.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02G")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)


            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension, with the counter DIASS, following the same negative day-count pattern. Captured
    ''' Cap1 overwrites DIASS before the amount is computed.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02H")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid leave. It follows the same day-count pattern, but the sign is not flipped, so the
    ''' amount is positive. For example, DIASC 2 at 300 gives 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02I")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASC and are paid, as in the uncaptured case.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave. A captured Cap1 is taken directly as the amount, not as days, and Cap2 and
    ''' Cap3 are ignored. Uncaptured, the days in DPXP.Total are paid at the daily salary, giving a
    ''' positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02P")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        ' Unlike the other leave steps, this value is not multiplied by
                        ' SueldoDiario and is not written back to DPXP.
                        .Total = .Cap1

                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days for vacation, charged negatively, with the counter DIASX. Captured days replace
    ''' DIASX, and Cap2 and Cap3 are used as entered.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02J")

                If .Capturado = True Then

                    'validamos si se capturo en CAP1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        'validamos si se capturo en CAP2
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                        'validamos si se capturo en CAP3
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Commissions. There is no Capturado check; the first nonzero of Cap1, Cap2 and Cap3 becomes
    ''' Total. If all three are zero, Total keeps its previous value, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = (.Item("03").Total - .Item("03").Exento)
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra rooms. Total is cleared first. When captured, Cap1 rooms are multiplied by the
    ''' CuartosExtras rate and Cap2 is added; for example, 3 rooms at 50 plus 20 give 170. Otherwise
    ''' the count and cost come from the first row returned by CLS_CALCULO.CalculoCuartosExtras for
    ''' the worker and period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tblCuartosLaborados As New DataTable

        Try
            With mCONCEPTOS
                Dim RefCuartosLaborados As DataRow
                Dim TotalCuartosLaborados As Double = 0
                Dim CantidadCuartos As Integer = 0
                ' Clearing Total here means an empty or missing lookup result leaves the concept
                ' at zero instead of keeping an earlier amount.
                .Item("04").Total = 0
                If .Item("04").Capturado = True Then
                    .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The company and worker keys are trimmed and the form key is upper-cased
                    ' before the lookup. The table created above is replaced by the returned one.
                    tblCuartosLaborados = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If (Not tblCuartosLaborados Is Nothing) Then
                        If (tblCuartosLaborados.Rows.Count > 0) Then
                            RefCuartosLaborados = tblCuartosLaborados.Rows(0)
                            ' Null COSTO_TOTAL or TOTAL_CUARTOS columns fall back to zero. Only
                            ' the first row is read, even if several are returned.
                            TotalCuartosLaborados = CDbl(IIf(Not IsDBNull(RefCuartosLaborados.Item("COSTO_TOTAL")), RefCuartosLaborados.Item("COSTO_TOTAL"), 0))
                            CantidadCuartos = CInt(IIf(Not IsDBNull(RefCuartosLaborados.Item("TOTAL_CUARTOS")), RefCuartosLaborados.Item("TOTAL_CUARTOS"), 0))
                        End If
                        ' When the table has no rows, Cap1 and Total are both set to zero. When
                        ' the call returns Nothing, Cap1 keeps its old value and Total stays zero.
                        .Item("04").Cap1 = CantidadCuartos
                        .Item("04").Total = TotalCuartosLaborados
                    End If
                End If
                ' The room amount, whether captured or looked up, always joins the PGR1
                ' accumulator after the branch, including when it is zero.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = (.Item("04").Total - .Item("04").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
