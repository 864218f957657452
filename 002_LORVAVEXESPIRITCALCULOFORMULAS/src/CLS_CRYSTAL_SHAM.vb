' Computes payroll concepts for one worker over one period. Each public method fills one entry of
' the shared mCONCEPTOS collection, which is looked up by string key. A method first checks
' Capturado: when it is set, Cap1, Cap2 and Cap3 are tried in turn; otherwise the amount comes
' from a day count held in another entry times mTRABAJADOR.SueldoDiario. Methods read and write
' shared entries such as "DNOM", "SEPD" and "PGR1", so the order of calls decides what each one
' sees. Errors are shown in a message box and swallowed, so a run continues with partial values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Sets the "01" entry. When captured with a nonzero Cap1, Cap1 is a day count paid at
    ''' SueldoDiario and also overwrites "DNOM". Otherwise a nonzero Cap2 is taken as the amount
    ''' itself, else the amount is zero. When not captured, the "DVIG" day count is paid. That pay
    ''' is split between SalarioAnterior and SueldoDiario when the worker has a movement inside the
    ''' period. The result is then added to "PGR1".
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Only the innermost With applies to a bare .Item, so every .Item below resolves
            ' against mCONCEPTOS. Worker and period members are written with their full names.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado = True Then
                            If .Item("01").Cap1 <> 0 Then
                                ' "DNOM" is assigned here, while p_02_SeptimoDia adds to it with
                                ' +=. This method must therefore run before that one, or the
                                ' seventh-day days would be overwritten.
                                .Item("DNOM").Total = .Item("01").Cap1
                                ' Example: Cap1 = 15 days and SueldoDiario = 500 give Total =
                                ' 7500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * _
                                                    .Item("01").Cap1
                            Else
                                ' Cap2 is a ready amount and is not multiplied by any salary.
                                If .Item("01").Cap2 <> 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                Else
                                    .Item("01").Total = 0
                                End If
                            End If
                        Else

                            ' Cap1 receives the "DVIG" day count. It becomes the multiplier on the
                            ' no-movement path and the total of days on the movement path.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            Dim SUELDO_ANTERIOR As Double
                            Dim SUELDO_ACTUAL As Double

                            ' When a movement falls between the period's start and end dates, the
                            ' days are split. DiasMovimiento days (less any exception day) are
                            ' paid at the current SueldoDiario, and the rest of the "DVIG" days
                            ' are paid at SalarioAnterior.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                Dim Excepcion As Integer = 0
                                ' One day is taken off the current-salary days only when all five
                                ' hold: the category starts with "Q", the period has 16 days,
                                ' CategoriaFactor is "C", PagoConfianza is on and IsMesFin is
                                ' true. And evaluates every operand; it does not stop at the first
                                ' False.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                   mPERIODO.Dias = 16 And _
                                   mTRABAJADOR.CategoriaFactor = "C" And _
                                   gPARAMS02.PagoConfianza = True And _
                                   mPERIODO.IsMesFin = True Then
                                    Excepcion = 1
                                End If
                                ' Example: SueldoDiario 500, DiasMovimiento 6, exception 1 gives
                                ' 500 × 5 = 2500.
                                SUELDO_ACTUAL = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - Excepcion)
                                ' The previous-salary days are what remain of "DVIG". Example:
                                ' DVIG 15 and 5 current days leave 10 days; at SalarioAnterior 450
                                ' that is 4500, so Total becomes 7000.
                                SUELDO_ANTERIOR = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - Excepcion)))
                                .Item("01").Total = SUELDO_ACTUAL + SUELDO_ANTERIOR
                            Else
                                ' Without a movement the whole "DVIG" count is paid at
                                ' SueldoDiario, e.g. 15 × 500 = 7500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                        ' Exento is forced to zero, so Gravado always equals the full Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' "PGR1" accumulates with +=. Calling this twice without resetting "PGR1"
                        ' counts the amount twice.
                        .Item("PGR1").Total += .Item("01").Total


                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is only displayed. Steps after the failing line, including the "PGR1"
            ' addition, are skipped, and the caller is not told.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "01A". A captured Cap1 is taken as the amount; otherwise the worker's SueldoMensual is
    ''' used. Either way, the value is added to "PGR1" with Exento zero.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("01A").Capturado = True Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        ' SueldoMensual is used whole; it is not scaled by the period's days.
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

    ''' <summary>
    ''' Sets "01B" only from a captured Cap1. When not captured, Total keeps whatever value it
    ''' already held, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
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
    ''' Sets "02". When captured, a nonzero Cap1 is a day count paid at SueldoDiario; otherwise Cap2
    ''' and then Cap3 are taken as plain amounts, else zero. When not captured, the day count comes
    ''' from "SEPD". Unlike "01", the result is not added to "PGR1".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are added to the "DNOM" count that p_01_Sueldo
                        ' assigned earlier, so "DNOM" ends up holding both day counts.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' "SEPD".Total is overwritten with the captured days, so later readers of
                        ' "SEPD".Total see this count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else

                    ' With PagoVigencia = "NO" the days come from "SEPD".Cap1; for any other value
                    ' they come from "SEPD".Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 2 days × SueldoDiario 500 = 1000.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' With mCONCEPTOS.Item("02") is the same entry as the With target, so these lines
                ' act on it just as the bare members above do.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "02A" as a deduction, so every day-based amount is negative. A captured Cap1 is the day
    ''' count and is also written into "DIASF". Cap2 and Cap3 are taken as amounts with their sign
    ''' as entered. When not captured, the "DIASF" days are used.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 3 days × 500 × -1 = -1500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Cap1 mirrors the day count used, so the entry shows the days behind the
                    ' amount even when nothing was captured.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1)
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                ' Gravado carries the negative Total, since Exento is zero.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as "02A" for "02B", with "DINCAP" as the shared day count: captured days are
    ''' written into it, and otherwise the days are read from it, paid negative at SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02C", using "DIASM". Captured Cap1 days are stored there;
    ''' otherwise "DIASM" days × SueldoDiario × -1 gives the amount.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02D", using "DIAST" as the day count stored on capture and read
    ''' otherwise. Amounts from days are negative.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02E", using "DIASO". Example: 2 days at 500 gives -1000.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02F", using "DIASP" as the shared day count, with negative
    ''' day-based amounts.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02G", using "DIASR". The count is multiplied by a full
    ''' SueldoDiario, so it is treated as whole days, not hours.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same scheme as "02A" for "02H", using "DIASS" as the day count stored on capture and read
    ''' otherwise. Amounts from days are negative.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Same capture order as "02A", using "DIASC", but the day-based amounts are positive. Example:
    ''' 2 days × 500 = +1000.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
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
    ''' Sets "02P". A captured nonzero Cap1 is the amount itself, not a day count, and Cap2 and Cap3
    ''' are ignored. When not captured, the "DPXP" days are paid at SueldoDiario as a positive
    ''' amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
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
    ''' Same scheme as "02A" for "02J", using "DIASX" as the shared day count. Amounts from days are
    ''' negative.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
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
    ''' Sets "03" without checking Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes
    ''' Total. If all three are zero, Total keeps its previous value, and that value is still added
    ''' to "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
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
    ''' Sets "04" and adds it to "PGR1". Captured values are priced from Cap1 and Cap2. Otherwise
    ''' the count and cost come from the first row that CLS_CALCULO.CalculoCuartosExtras returns for
    ''' this worker and period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' This table is replaced by the calculation result when the value is not captured.
        Dim mTabla As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mRow As DataRow
                        Dim mTotalImporte As Double = 0
                        Dim mTotalCuartoExtra As Integer = 0

                        ' Total is cleared first, so when no table comes back the entry ends at
                        ' zero rather than keeping an old value.
                        .Item("04").Total = 0

                        If .Item("04").Capturado = True Then
                            ' Cap1 is a count multiplied by gPARAMS02.CuartosExtras, and Cap2 is
                            ' added as an amount. Example: 3 × 150 + 100 = 550.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else

                            ' Company and worker keys are trimmed, and the form key is trimmed and
                            ' upper-cased, before the lookup.
                            mTabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If Not mTabla Is Nothing Then
                                If mTabla.Rows.Count > 0 Then
                                    mRow = mTabla.Rows.Item(0)
                                    ' Only the first row is read. DBNull columns fall back to 0,
                                    ' and IIf evaluates both branches before choosing one.
                                    mTotalImporte = IIf(IsDBNull(mRow.Item("COSTO_TOTAL")) = False, mRow.Item("COSTO_TOTAL"), 0)
                                    ' The count is stored in an Integer, so a fractional value
                                    ' from the row is rounded on conversion.
                                    mTotalCuartoExtra = IIf(IsDBNull(mRow.Item("TOTAL_CUARTOS")) = False, mRow.Item("TOTAL_CUARTOS"), 0)
                                End If
                                ' Cap1 and Total are written even for an empty table, and then
                                ' they become 0.
                                .Item("04").Cap1 = mTotalCuartoExtra
                                .Item("04").Total = mTotalImporte
                            End If
                        End If


                        ' "PGR1" grows by the "04" total on every call, including the zero case.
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
