' Calculates payroll concept amounts for one worker and one period, with one method per concept
' code, and each method writes Total, Exento and Gravado on the entry keyed by that code in the
' concepts collection. The methods follow the same pattern: a captured entry takes its amount from
' its own Cap1, Cap2 or Cap3 values, and otherwise the amount is derived from the worker's daily
' salary and a day count read from a companion concept such as DVIG, SEPD or DIASF. Codes 01, 01A,
' 01B, 03 and 04 add their Total into the PGR1 concept, and most 02-series codes produce negative
' totals. The methods share state only through the passed collection and the global gPARAMS02
' settings, so call order matters wherever one method reads or increments a concept that another
' method assigns, as with DNOM. Every exception is caught and shown in a message box that names
' the method, and any writes made before the failure are kept.
Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

    Dim OPERACION As String

    Public Function p_01_Sueldo( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                                            )
        ' Any exception, including a missing concept key, is caught here and shown in a message
        ' box, and the function then returns without a value. Concept fields already written
        ' before the failure keep their new values.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 is read as a number of days. Cap2 is used only when Cap1 is
                    ' zero, and it is read as a ready-made amount.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to. p_02_SeptimoDia later adds its
                            ' own days to DNOM, so this method must run first, or the assignment
                            ' would wipe out the seventh-day days.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When nothing was captured, Cap1 is loaded from the DVIG total. The
                        ' plain-salary branch below then multiplies the daily salary by that day
                        ' count.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' If the worker has a movement inside the period dates, the days are split
                        ' between the current daily salary and the previous salary, and the two
                        ' parts are added.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            Dim DX As Integer = 0

                            ' VB's And evaluates every operand, so all five conditions are always
                            ' checked. DX becomes 1 only for a period whose category starts with
                            ' Q, that lasts 16 days and is flagged as month end, for a worker
                            ' whose CategoriaFactor is C, and only when PagoConfianza is set.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And
                               mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And
                               mPERIODO.IsMesFin Then
                                DX = 1
                            End If

                            ' Worked example with DX = 0, DVIG = 15, DiasMovimiento = 5,
                            ' SueldoDiario = 300 and SalarioAnterior = 250: the current part is
                            ' 300 × 5 = 1500 and the previous part is 250 × (15 − 5) = 2500, for a
                            ' Total of 4000. With DX = 1, DVIG = 16 and DiasMovimiento = 6, the
                            ' result is 300 × 5 + 250 × (16 − 5) = 4250.
                            Dim dSueldoActual As Double = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - DX)
                            Dim dSueldoAnterior As Double = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - DX))

                            .Item("01").Total = dSueldoActual + dSueldoAnterior
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ' Nothing is exempt, so the taxable part equals the full Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = (.Item("01").Total - .Item("01").Exento)

                    ' PGR1 is built up with +=, so a second call in the same run would add this
                    ' amount again.
                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_01A_Honorarios( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Errors are caught and reported the same way as in p_01_Sueldo.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 is used directly as the amount. Otherwise the worker's
                    ' monthly salary is used whole, without any day count or proration.
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' The amount is added to PGR1 before Exento and Gravado are set, but it uses
                    ' only Total, so that order does not change the sum.
                    With mCONCEPTOS.Item("PGR1")
                        .Total += mCONCEPTOS.Item("01A").Total
                    End With
                End With
                .Item("01A").Exento = 0
                .Item("01A").Gravado = (.Item("01A").Total - .Item("01A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    Public Function p_01B_HonorariosAsimilables( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                                                )
        Try
            With mCONCEPTOS
                ' Total changes only when the entry is captured. Otherwise whatever Total the
                ' entry already holds is what gets added to PGR1 and taxed.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                ' PGR1 is incremented by this concept's Total on every call.
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("01B").Total
                End With
                .Item("01B").Exento = 0
                .Item("01B").Gravado = (.Item("01B").Total - .Item("01B").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    Public Function p_02_SeptimoDia( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )

        ' Captured Cap1 counts days paid at the daily salary. Cap2 and Cap3 are taken as amounts,
        ' tried in that order, and the first nonzero one wins.
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 2 and SueldoDiario = 300 give a Total of 600. DNOM grows
                        ' by 2, and SEPD.Total is overwritten with 2.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' This relies on p_01_Sueldo having already assigned DNOM, because here
                        ' the days are added to it, not assigned.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' With PagoVigencia set to NO, the day count is read from SEPD.Cap1. With any
                    ' other value it is read from SEPD.Total, which the captured branch above may
                    ' have overwritten on an earlier call.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
            End With
            ' Exento and Gravado are set outside the With block, but they still refer to the same
            ' 02 entry.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = (mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento)
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    Public Function p_02A_FaltaInjust( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            With mCONCEPTOS.Item("02A")
                ' A captured Cap1 is a number of days. It is copied into DIASF and charged as a
                ' negative amount. Cap2 and Cap3 are copied unchanged, so their sign is whatever
                ' was entered.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 3 days at a daily salary of 300 give a Total of −900.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the day count comes from DIASF.Total and is stored back
                    ' into Cap1. The amount is that count times the daily salary, negated.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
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

    Public Function p_02B_IncapEG( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, but the day count is kept in the
            ' DINCAP concept. Captured days are written to DINCAP, and when nothing was captured
            ' the days are read from DINCAP.
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' Negating the amount makes these days reduce pay. For example, 4 days at
                        ' 250 give −1000.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    Public Function p_02C_IncapMaternidad( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' This uses the same captured-or-derived scheme, with DIASM holding the day count.
            ' Captured Cap2 and Cap3 amounts are not negated.
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM.Total = 7 and SueldoDiario = 200 give a Total of −1400.
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02D_IncapRT( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' This uses the same scheme with DIAST as the day-count concept. Derived totals are
            ' negative, and captured Cap2 and Cap3 amounts keep the sign they were entered with.
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    Public Function p_02E_PermisoSolidario( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' DIASO holds the day count for this concept. A captured Cap1 overwrites DIASO.Total,
            ' and that value is then read back on a later uncaptured call.
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    Public Function p_02F_PermisoSSueldo( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' DIASP holds the day count here. A zero day count gives a Total of 0, because 0 times
            ' any salary, negated, is still 0.
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    Public Function p_02G_Retardos( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' DIASR holds the count for this concept, and each unit is charged at one full daily
            ' salary. For example, 2 in DIASR at 300 gives −600.
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    Public Function p_02H_Suspendido( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' DIASS holds the day count. The result follows the same negative-days formula used by
            ' the other deduction concepts in this class.
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    Public Function p_02I_PermisoCSueldo( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' Unlike the deduction concepts, this amount is not negated. Days from Cap1 or DIASC
            ' are paid at the daily salary as a positive Total.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: Cap1 = 2 at 300 gives a Total of +600, and DIASC is set to 2.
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
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02P_PermisoPaternidad( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            With mCONCEPTOS.Item("02P")
                ' Here a captured Cap1 is the amount itself, not a day count, and no Cap2 or Cap3
                ' fallback exists. A zero Cap1 gives a Total of 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' When nothing was captured, the days come from DPXP.Total and are paid
                    ' positively. For example, 5 days at 300 give 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    Public Function p_02J_DescansoXVac( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' DIASX holds the day count for this concept, and the derived Total is negative, just
            ' like the absence concepts above.
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' When DIASX is empty or zero, Total becomes 0, and Gravado is then 0 as well.
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    Public Function p_03_Comisiones( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        Try
            ' The captured flag is not checked here. Cap1, Cap2 and Cap3 are tried in order, and
            ' the first nonzero one becomes Total.
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ' If all three Cap values are zero, Total keeps whatever value it already had, and
                ' that value is what PGR1 and Gravado receive.
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("03").Total
                End With

                .Item("03").Exento = 0
                .Item("03").Gravado = (.Item("03").Total - .Item("03").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                            )
        ' The DataTable is allocated up front, but it is replaced by the query result when nothing
        ' was captured.
        Dim oTEMP As New DataTable
        Try
            With mCONCEPTOS
                Dim dCosto As Double = 0
                Dim dCantidad As Integer = 0
                ' Total is cleared first, so a missing query result still leaves a Total of 0
                ' rather than a stale amount.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    ' A captured Cap1 counts rooms charged at the configured CuartosExtras rate,
                    ' and Cap2 is added on top as an amount. For example, Cap1 = 3 with a rate of
                    ' 150 and Cap2 = 50 gives 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else

                    ' Without a capture, the room count and cost for the worker and period come
                    ' from CalculoCuartosExtras. The company key and the worker key are trimmed,
                    ' and the form key is trimmed and upper-cased before the call.
                    oTEMP = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                mTRABAJADOR.Clave.Trim, _
                                mPERIODO.FechaInicial, _
                                mPERIODO.FechaFinal, _
                                gPARAMS02.CuartosExtras, _
                                gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' A Nothing result leaves Cap1 untouched and Total at 0. An empty table sets
                    ' both Cap1 and Total to 0, because the defaults declared above are used.
                    If Not oTEMP Is Nothing Then
                        If oTEMP.Rows.Count > 0 Then

                            ' Only the first row is read, so any further rows returned are
                            ' ignored.
                            Dim row As DataRow = oTEMP.Rows(0)

                            ' IIf evaluates both of its branches, but a DBNull column still ends
                            ' up as 0 here, because the DBNull check selects the zero before CDbl
                            ' converts the value.
                            dCosto = CDbl(IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0))

                            ' CInt rounds any fractional room total to the nearest integer, using
                            ' banker's rounding.
                            dCantidad = CInt(IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0))

                        End If

                        .Item("04").Cap1 = dCantidad
                        .Item("04").Total = dCosto
                    End If

                End If

                ' PGR1 receives the room cost in both the captured case and the queried case.
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("04").Total
                End With

                .Item("04").Exento = 0
                .Item("04").Gravado = (.Item("04").Total - .Item("04").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
