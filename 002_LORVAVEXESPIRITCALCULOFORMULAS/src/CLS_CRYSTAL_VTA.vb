' Computes payroll concept amounts, one method per concept, each reading and writing entries of a
' shared concept collection keyed by code strings such as "01", "02A" or "PGR1". Every method has
' the same six-parameter signature, but most use only the worker, the period, the concept
' collection and the global gPARAMS02. The usual pattern is: when the concept was captured, a
' nonzero Cap1 counts units paid at SueldoDiario, otherwise Cap2 and then Cap3 are taken as ready
' amounts; when it was not captured, the units come from a counter concept (such as "DVIG", "SEPD"
' or "DIASF") that must already hold values before the call. Methods "01", "01A", "01B", "03" and
' "04" add their Total into "PGR1", and "01" assigns "DNOM" while "02" adds to it, so the order of
' calls changes those shared totals. Every method sets Exento to 0 and Gravado to Total, and on an
' exception it shows a message box and returns Nothing, leaving the collection partly updated.
Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO  'implementa la Interfaz


    Private OPERACION As String

    ''' <summary>
    ''' Fills concept "01" from captured days, a captured amount, or the period's "DVIG" days,
    ''' splitting the days between the current and previous salary when the worker had a movement
    ''' inside the period dates.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        '01 DIAS TRABAJADOS ... 
                        If (mCONCEPTOS("01").Capturado) Then
                            '========================================================
                            'x unidades a pagar 
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                ' "DNOM" is assigned here, not added to, so this must run before
                                ' p_02_SeptimoDia, which adds its captured units to "DNOM" with
                                ' +=; in the other order the seventh-day units would be lost.
                                mCONCEPTOS("DNOM").Total = CDbl(mCONCEPTOS("01").Cap1)
                                ' Captured days times the current daily wage, e.g. Cap1 = 15 and
                                ' SueldoDiario = 300 give 4500.
                                mCONCEPTOS("01").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1)
                            Else
                                '========================================================
                                If (mCONCEPTOS("01").Cap2 <> 0) Then
                                    ' Cap2 is used as a finished amount and is not multiplied by
                                    ' the daily wage.
                                    mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                                Else
                                    mCONCEPTOS("01").Total = 0
                                End If
                                '========================================================
                            End If

                        Else

                            ' When not captured, the day count is taken from "DVIG".Total and
                            ' written back into Cap1, so the plain case below multiplies that
                            ' stored value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                            Else
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                            End If
                            '========================================================
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then

                                ' Days to move from the new salary to the previous salary; it
                                ' stays 0 except in the single case tested next.
                                Dim LX_DIAS_RESTA_01 As Integer = 0
                                ' Only a 16-day period whose category starts with "Q", for a
                                ' worker with CategoriaFactor "C", with PagoConfianza on and
                                ' IsMesFin true, drops one day. An empty Categoria gives "" from
                                ' Mid and fails the test. And does not short-circuit, so every
                                ' operand is evaluated.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                    LX_DIAS_RESTA_01 = 1
                                End If
                                ' Days since the movement at the current wage, e.g. SueldoDiario
                                ' 300 and DiasMovimiento 6 with no adjustment give 1800; with the
                                ' adjustment it is 5 days, giving 1500.
                                Dim LXPAGO As Double = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - LX_DIAS_RESTA_01)
                                ' The remaining "DVIG" days go at SalarioAnterior, e.g. DVIG 15,
                                ' DiasMovimiento 6, SalarioAnterior 280 give 9 × 280 = 2520, for a
                                ' total of 4320. With the one-day adjustment the old salary covers
                                ' 10 days, so the dropped day is paid at the previous rate rather
                                ' than lost.
                                Dim LXPAGOANTERIOR As Double = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - (mTRABAJADOR.DiasMovimiento - LX_DIAS_RESTA_01))
                                mCONCEPTOS("01").Total = LXPAGO + LXPAGOANTERIOR
                            Else
                                ' Cap1 holds the "DVIG" day count set above, e.g. 15 × 300 = 4500.
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            End If

                        End If


                        'SE MUEVE ESTA LINEA PARA QUE SE PUEDA MODIFICAR LA MANERA DE CALCULAR LOS CONCEPTOS
                        mCONCEPTOS("01").Exento = 0
                        ' With Exento forced to 0, Gravado always equals Total.
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                        ' "PGR1" is accumulated and never reset here, so its value depends on what
                        ' earlier calls in the same run left in it; calling this twice adds the
                        ' amount twice.
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("01").Total
                    End With
                End With
            End With

        Catch ex As Exception
            ' The message names the method; the function then returns Nothing, and any step after
            ' the failing one (including the "PGR1" addition) is skipped.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function   '--- p_01_Sueldo 

    ''' <summary>
    ''' Concept "01A" is the captured Cap1 amount when captured, otherwise the worker's full
    ''' SueldoMensual, with no adjustment for days in the period.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("01A").Capturado Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                    Else
                        mCONCEPTOS("01A").Total = .SueldoMensual
                    End If
                End With
                ' The addition uses Total, so it gives the same result whether it runs before or
                ' after Exento and Gravado are set.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("01A").Total


                mCONCEPTOS("01A").Exento = 0
                mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function 'p_01A_Honorarios

    ''' <summary>
    ''' Only a captured concept gets a new Total; otherwise Total keeps whatever value it already
    ''' held, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("01B").Capturado Then
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                ' "PGR1" receives this amount even when it was not recalculated above.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("01B").Total
                mCONCEPTOS("01B").Exento = 0
                mCONCEPTOS("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day pay for concept "02" as units times SueldoDiario. Unlike
    ''' p_01_Sueldo it does not add to "PGR1".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to the day count left by p_01_Sueldo, e.g. 12 days from "01" plus 2
                        ' here gives "DNOM" = 14.
                        mCONCEPTOS("DNOM").Total += .Cap1

                        ' The captured units overwrite "SEPD".Total, which is the value the
                        ' non-captured branch reads whenever PagoVigencia is not "NO".
                        mCONCEPTOS("SEPD").Total = .Cap1
                    Else
                        ' Cap2 takes precedence over Cap3 when both are nonzero; both are used as
                        ' amounts, not units.
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' The source of the units depends on the exact string "NO": "SEPD".Cap1 in
                    ' that case, "SEPD".Total in every other case.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Units are copied into Cap1 before pricing, e.g. 2 × 300 = 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' These lookups refer to the same "02" item the With block holds.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function   'p_02_SeptimoDia

    ''' <summary>
    ''' Treats concept "02A" as a deduction: the units come from a captured Cap1 or from "DIASF",
    ''' and are priced at SueldoDiario and negated.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02A")

                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Captured days are written to "DIASF" and become a negative amount, e.g.
                        ' 2 × 300 → -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            ' Cap2 and Cap3 are stored as entered, without the sign flip applied
                            ' to Cap1 units, so a deducting amount must already be negative.
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else

                    ' Not captured: the "DIASF" day count is copied into Cap1 so the concept
                    ' records how many days it deducted.
                    .Cap1 = mCONCEPTOS("DIASF").Total

                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        ' Deduction is days times SueldoDiario negated, e.g. 3 × 300 → -900.
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If
                End If

                ' Not added to "PGR1"; the negative Total reaches only this concept's own Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, using "DINCAP" as the day counter: captured
    ''' Cap1 days are written to it, otherwise its Total supplies the days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS("02B")

                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' E.g. 4 days at 300 give -1200.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' The counter is copied into Cap1 before pricing, so Cap1 always holds the
                    ' days actually deducted on this path.
                    .Cap1 = mCONCEPTOS("DINCAP").Total

                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative-day pattern, using "DIASM" as the counter; captured days overwrite that
    ''' counter's Total.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' Cap1 days become a negative amount, e.g. 7 × 300 → -2100.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total

                    ' Reads "DIASM".Total directly; a zero counter gives a Total of 0 (shown as -0
                    ' in floating point).
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative-day pattern, using "DIAST" as the counter for concept "02D".
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Units are negated after multiplication, e.g. 1 × 300 → -300.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' Cap1 mirrors the counter so the stored units match the deducted amount.
                    .Cap1 = mCONCEPTOS("DIAST").Total

                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function    'p_02D_IncapRT

    ''' <summary>
    ''' Same negative-day pattern, using "DIASO" as the counter for concept "02E".
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASO").Total = .Cap1
                        ' E.g. 2 days at 250 give -500.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' A missing "DIASO" entry makes the indexer fail, and the exception is caught
                    ' and shown below.
                    .Cap1 = mCONCEPTOS("DIASO").Total

                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function    'p_02E_PermisoSolidario

    ''' <summary>
    ''' Same negative-day pattern, using "DIASP" as the counter for concept "02F".
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' E.g. 3 days at 300 give -900.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total

                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function    'p_02F_PermisoSSueldo

    ''' <summary>
    ''' Same negative-day pattern for concept "02G", using "DIASR" as the counter, so captured units
    ''' are priced as whole days at SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASR").Total = .Cap1
                        ' E.g. 1 unit at 300 gives -300.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total

                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function    'p_02G_Retardos

    ''' <summary>
    ''' Same negative-day pattern for concept "02H", using "DIASS" as the counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H") 'Muestra este concepto sin validar asistencia
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASS").Total = .Cap1
                        ' Captured days are recorded in "DIASS" before the negative amount, e.g. 5
                        ' × 300 → -1500.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If

                Else

                    ' Not captured: the day count comes from "DIASS" and is copied into Cap1.
                    .Cap1 = mCONCEPTOS("DIASS").Total

                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function    'p_02H_Suspendido

    ''' <summary>
    ''' Same day pattern as the deductions, using "DIASC" as the counter, except that the result
    ''' stays positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS("02I")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' No sign flip here, e.g. 2 × 300 → 600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total

                    ' Positive amount from the counter, e.g. "DIASC" 1 at 300 gives 300.
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function    'p_02I_PermisoCSueldo

    ''' <summary>
    ''' Positive day pay for concept "02P". When captured, only Cap1 is considered (Cap2 and Cap3
    ''' are ignored), and the captured days are not written back to "DPXP".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        ' Captured with zero units always gives a zero amount, whatever Cap2 or
                        ' Cap3 hold.
                        .Total = 0
                    End If
                Else
                    ' Not captured: the days come from "DPXP".Total, e.g. 5 days at 300 give 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total

                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative-day pattern for concept "02J", using "DIASX" as the counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If (.Cap1 <> 0) Then
                        'x unidades a pagar 
                        mCONCEPTOS("DIASX").Total = .Cap1
                        ' E.g. 6 days at 300 give -1800.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        If (.Cap2 <> 0) Then
                            .Total = .Cap2
                        ElseIf (.Cap3 <> 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' Cap1 is refreshed from "DIASX" so it matches the amount deducted.
                    .Cap1 = mCONCEPTOS("DIASX").Total

                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function    'p_02J_DescansoXVac

    ''' <summary>
    ''' Takes concept "03" from the first nonzero of Cap1, Cap2, Cap3 as a ready amount, without
    ''' checking Capturado and without using the daily wage, then adds it to "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                'B. A)---PARA CRYSTAL----------------------------------------------------------------------
                If (.Item("03").Cap1 <> 0) Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        ' Reached only when Cap1 is 0; Cap2 wins over Cap3.
                        .Item("03").Total = .Item("03").Cap2
                    ElseIf (.Item("03").Cap3 <> 0) Then
                        .Item("03").Total = .Item("03").Cap3
                    End If
                End If
                ' When all three captures are 0, Total is left unchanged and that old value is
                ' still added here.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function    'p_03_Comisiones

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The totals start at 0, so a query with no rows, or with null columns, yields zero rooms
        ' and zero cost.
        Dim dt As New DataTable, dr As DataRow, ldblCostoTotal As Double = 0, lintTotalCuartos As Integer = 0
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Total is cleared first, so a result table of Nothing leaves the concept
                        ' at 0, while Cap1 keeps its earlier value.
                        mCONCEPTOS("04").Total = 0
                        If mCONCEPTOS("04").Capturado Then
                            ' Captured: rooms times the gPARAMS02.CuartosExtras unit price, e.g. 3
                            ' × 150 = 450.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                            ' Cap2 is an extra amount added on top, e.g. 450 + 50 = 500.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Total + mCONCEPTOS("04").Cap2
                        Else
                            ' Not captured: the rooms and their cost come from
                            ' CLS_CALCULO.CalculoCuartosExtras for this worker over the period
                            ' dates, passing trimmed keys, the unit price and the uppercased form
                            ' key.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim)

                            If dt IsNot Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' Only the first row is read; any further rows are ignored.
                                    dr = dt.Rows(0)
                                    ' A DBNull value becomes 0 before conversion, so a null column
                                    ' yields 0 rather than an exception.
                                    ldblCostoTotal = CDbl(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))
                                    lintTotalCuartos = CInt(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))


                                End If

                                ' Set even when the table has no rows, in which case both Cap1 and
                                ' Total become 0 from the initial values.
                                mCONCEPTOS("04").Cap1 = lintTotalCuartos
                                mCONCEPTOS("04").Total = ldblCostoTotal
                            End If
                        End If
                        ' Added after the reset above, so this call contributes only the amount it
                        ' just computed.
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("04").Total

                        mCONCEPTOS("04").Exento = 0
                        mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error message names the method; the function returns Nothing and "PGR1" misses
            ' this amount if the failure comes before it.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function    'p_04_CuartosExtras

End Class
