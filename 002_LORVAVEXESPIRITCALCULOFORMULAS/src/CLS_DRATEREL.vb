' Computes payroll concept amounts for one worker in one period. Each function reads and writes
' entries of the shared concepts collection, looked up by code strings. When a concept is marked
' as captured, the entered values are used: Cap1 is a day count multiplied by the daily salary,
' and Cap2 or Cap3 are fixed amounts, checked in that order. Otherwise the day count is taken from
' a counter concept (DVIG, SEPD, DIASF and similar) that must be filled before the call. Absence
' concepts produce negative totals, and sueldo, honorarios, comisiones and cuartos extras also add
' their total into the PGR1 accumulator. Results live only in the collection, because the
' functions declare no return type and return nothing.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Works out the base salary in concept 01 from days times daily salary. When a salary movement
    ''' falls inside the period, the days are split between the current and the previous salary. It
    ''' overwrites DNOM, which p_02_SeptimoDia later adds to, so this function must run first for
    ''' DNOM to hold both counts.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                )

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' Only the innermost With is in effect, so every ".Item" below refers to
                    ' mCONCEPTOS, and worker and period fields are always reached through their
                    ' full names.
                    With mCONCEPTOS

                        ' A captured entry takes priority over any calculation. Cap1 (days) wins
                        ' over Cap2 (amount), and if both are zero the total is 0.
                        If .Item("01").Capturado Then

                            If .Item("01").Cap1 <> 0 Then

                                ' Captured days also become the nominal-day count in DNOM,
                                ' replacing any earlier value.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If

                        Else

                            ' Either setting of PagoVigencia leads to the same result: Cap1 takes
                            ' the day count held in DVIG's Total.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                .Item("01").Cap1 = .Item("DVIG").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            ' When the worker's movement check passes for the period's date range,
                            ' the amount is built from two salaries instead of one.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, _
                                                          mPERIODO.FechaInicial, _
                                                          mPERIODO.FechaFinal) Then

                                Dim p_pago_fin_mes_confianza As Integer = 0

                                ' VB's And evaluates every operand, so all five conditions are
                                ' always read. When all of them hold (a Q category, 16 days,
                                ' factor "C", the PagoConfianza flag and the end of the month),
                                ' one day is shifted from the new salary to the previous one.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                   mPERIODO.Dias = 16 And _
                                   mTRABAJADOR.CategoriaFactor = "C" And _
                                   gPARAMS02.PagoConfianza And _
                                   mPERIODO.IsMesFin = True Then

                                    p_pago_fin_mes_confianza = 1
                                End If


                                ' Days since the movement are paid at the current daily salary.
                                ' For example, with SueldoDiario 300, DiasMovimiento 6 and no
                                ' adjustment, this is 1800. With the adjustment it becomes 300 × 5
                                ' = 1500.
                                Dim p_diario_actual As Double = _
                                    (mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.DiasMovimiento - p_pago_fin_mes_confianza)

                                ' The rest of the DVIG days are paid at the previous salary. For
                                ' example, with SalarioAnterior 280, DVIG 15 and DiasMovimiento 6,
                                ' this is 280 × 9 = 2520, giving 4320 in total. With the
                                ' adjustment and DVIG 16, it is 280 × 11 = 3080.
                                Dim p_diario_anterior As Double = _
                                    (mTRABAJADOR.SalarioAnterior) * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - p_pago_fin_mes_confianza))


                                Dim p_importe As Double = p_diario_actual + p_diario_anterior

                                .Item("01").Total = p_importe

                            Else
                                ' With no movement, the total is DVIG days times the daily salary,
                                ' for example 15 × 300 = 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            End If

                        End If

                        ' Nothing is exempt, so Gravado always equals Total for this concept.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' PGR1 is only ever added to here, so it keeps whatever it held before the
                        ' call. Running this function twice in one calculation counts the salary
                        ' twice.
                        .Item("PGR1").Total += .Item("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. Any concept values written before the
            ' failure stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the fee concept 01A. A captured Cap1 is taken as the amount itself, not as days, and
    ''' otherwise the full monthly salary is used. The result is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                     )

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    .Item("PGR1").Total += .Item("01A").Total

                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                )
        Try
            With mCONCEPTOS

                ' When 01B was not captured, its Total is left as it was and is still added to
                ' PGR1 and copied into Gravado.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the seventh-day concept 02 as days times daily salary, or a captured fixed amount. It
    ''' is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )

        Try

            '-----------------------------------------------------------------------------

            With mCONCEPTOS.Item("02")

                If .Capturado Then

                    ' Captured days are added to DNOM (after p_01_Sueldo has set it) and stored in
                    ' SEPD's Total, so later code sees the captured count.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        'INICIALIZAR DIAS NOMINALES
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1

                    ' Cap2 is checked before Cap3, and both are taken as final amounts with no day
                    ' multiplication.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' With PagoVigencia "NO", the days come from SEPD's Cap1. Any other setting
                    ' uses SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, 1 day at SueldoDiario 300 gives 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

            End With

            '-----------------------------------------------------------------------------

            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns unexcused absence days into a negative amount in concept 02A. The day count is read
    ''' from, or written to, the DIASF counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                      )
        Try

            With mCONCEPTOS.Item("02A")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' Captured days replace DIASF's Total, so any later reader of DIASF sees
                        ' the captured count.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the concept a deduction. For example, 2 days ×
                        ' 300 × -1 = -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        ' Captured Cap2 and Cap3 amounts are used as given, so their sign is
                        ' whatever was entered.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Both branches compute the same negative amount, so the 15-day threshold does
                    ' not change the result.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If

                ' Exento is always zeroed, so Gravado carries the full, possibly negative, total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts sick-leave days in concept 02B, following the same captured-or-counter pattern, with
    ''' DINCAP as the day counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                  )
        Try

            With mCONCEPTOS.Item("02B")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' Without a capture, Cap1 mirrors the DINCAP count so the entered days show
                    ' what was applied. For example, 3 days × 300 × -1 = -900.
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
    ''' Deducts maternity-leave days in concept 02C, with DIASM as the day counter. Captured days
    ''' overwrite that counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                           )
        Try

            With mCONCEPTOS.Item("02C")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' Uses the counter directly. A zero counter gives a total of 0.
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
    ''' Deducts work-risk leave days in concept 02D, with DIAST as the day counter, using the same
    ''' rules as the other absence concepts.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                  )
        Try

            With mCONCEPTOS.Item("02D")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' For example, a DIAST of 4 at SueldoDiario 250 gives -1000.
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
    ''' Deducts solidarity-leave days in concept 02E, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                           )
        Try

            With mCONCEPTOS.Item("02E")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' Cap1 is overwritten with the counter value, so a Cap1 left over from an
                    ' earlier run is not kept.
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
    ''' Deducts unpaid-leave days in concept 02F, with DIASP as the day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )
        Try

            With mCONCEPTOS.Item("02F")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' For example, a DIASP of 2 at SueldoDiario 300 gives -600.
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
    ''' Deducts late arrivals in concept 02G at a full day's salary per counted unit, with DIASR as
    ''' the counter.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try

            With mCONCEPTOS.Item("02G")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' The DIASR count is applied as whole days. For example, 1 at 300 gives -300.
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
    ''' Deducts suspension days in concept 02H, with DIASS as the day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                     )
        Try

            With mCONCEPTOS.Item("02H")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' For example, a DIASS of 3 at SueldoDiario 200 gives -600.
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
    ''' Pays paid-leave days in concept 02I. Unlike the other leave concepts, there is no -1 factor,
    ''' so the amount stays positive. DIASC is the day counter.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                          )
        Try

            With mCONCEPTOS.Item("02I")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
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
                    ' For example, a DIASC of 2 at SueldoDiario 300 gives +600.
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
    ''' Pays paternity leave in concept 02P. A captured Cap1 is taken as the final amount, not as
    ''' days. Cap2 and Cap3 are ignored, and the DPXP counter is never written here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                          )
        Try

            With mCONCEPTOS.Item("02P")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    Else
                        .Total = 0

                    End If

                Else
                    ' Without a capture, days come from DPXP and are paid positive. For example, 5
                    ' × 300 = 1500.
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
    ''' Deducts rest days taken as vacation in concept 02J, with DIASX as the day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                       )
        Try

            With mCONCEPTOS.Item("02J")

                If .Capturado Then

                    If .Cap1 <> 0 Then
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
                    ' For example, a DIASX of 2 at SueldoDiario 300 gives -600.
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
    ''' Sets commissions in concept 03 from the entered amounts without checking Capturado. Cap1
    ''' wins over Cap2, and Cap2 over Cap3.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try
            With mCONCEPTOS

                ' If all three values are zero, Total keeps its previous value, and that value is
                ' still added to PGR1 below.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3


                End If

                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes extra-room pay in concept 04, either from captured values or from a database query
    ''' over the period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                       )
        Try

            '-----------------------------------------------------------------------------------------
            'CONSULTA A BD
            '-----------------------------------------------------------------------------------------
            Dim p_recordset_cuartos As New DataTable
            Dim p_recordset_cuartos_ROW As DataRow

            '-----------------------------------------------------------------------------------------

            Dim p_cantidad As Double = 0
            Dim p_total_cuartos As Integer = 0

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Total is reset first so that a null query result leaves 0 rather than an
                        ' older value.
                        .Item("04").Total = 0

                        If .Item("04").Capturado Then

                            ' Captured Cap1 is scaled by the CuartosExtras parameter, and Cap2 is
                            ' added as an extra amount. For example, 3 × 150 + 50 = 500.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2

                        Else 'NOMINA ORDINARIA

                            ' Keys are trimmed and the form key is upper-cased before the query,
                            ' so stray spaces or letter case in stored values do not change the
                            ' lookup.
                            p_recordset_cuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                                                                                   mTRABAJADOR.Clave.Trim(), _
                                                                                   mPERIODO.FechaInicial, _
                                                                                   mPERIODO.FechaFinal, _
                                                                                   gPARAMS02.CuartosExtras, _
                                                                                   gPARAMS02.ClaveFormulario.ToUpper.Trim())

                            ' A null table leaves Cap1 unchanged and Total at 0. An empty table
                            ' sets both to 0.
                            If Not p_recordset_cuartos Is Nothing Then

                                If p_recordset_cuartos.Rows.Count > 0 Then

                                    ' Only the first row is read, and any further rows are
                                    ' ignored.
                                    p_recordset_cuartos_ROW = p_recordset_cuartos.Rows(0)

                                    ' A DBNull column becomes 0. IIf evaluates both branches, and
                                    ' the object result is converted implicitly to the target
                                    ' type.
                                    p_cantidad = IIf(Not IsDBNull(p_recordset_cuartos_ROW("COSTO_TOTAL")), p_recordset_cuartos_ROW("COSTO_TOTAL"), 0)
                                    p_total_cuartos = IIf(Not IsDBNull(p_recordset_cuartos_ROW("TOTAL_CUARTOS")), p_recordset_cuartos_ROW("TOTAL_CUARTOS"), 0)

                                End If

                                .Item("04").Cap1 = p_total_cuartos
                                .Item("04").Total = p_cantidad

                            End If

                        End If

                        ' Added to PGR1 even when the total is 0, so the accumulator only grows by
                        ' what this concept contributes.
                        .Item("PGR1").Total += .Item("04").Total

                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
