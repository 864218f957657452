' Computes one worker's payroll amounts for the salary concept and for the earnings and day-based
' deductions around it. Each method reads and writes entries of the shared mCONCEPTOS collection,
' which is keyed by concept code. Most methods follow one pattern. When a concept is flagged
' Capturado, its entered Cap1, Cap2 or Cap3 value decides the Total. Otherwise the days come from
' a companion counter concept and are multiplied by the worker's SueldoDiario. Sueldo,
' AsimiladoSalario, Comisiones, CuartosExtras and DiasPendientes add into PGR1 with +=, so PGR1
' must start at zero and each of them must run once per worker.
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CLS_SALDOS
Imports LORVAVEX.ESPIRIT.CLS_TIEMPoEXTRA
Imports System.windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO
    Private OPERACION As String
    ''' <summary>
    ''' Fills concept 01 with the ordinary salary. A captured Cap1 is a day count that also
    ''' overwrites DNOM, and a captured Cap2 is a fixed amount. Otherwise the days come from DNOM or
    ''' DVIG, depending on gPARAMS02.PagoVigencia. p_02_SeptimoDia adds to DNOM while this method
    ''' overwrites it, so the order in which the two run changes DNOM's final value.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasMov As Integer

                    Dim mSueldoVigencia As Double
                    Dim mSueldoNuevo As Double

                    With mPERIODO


                        ' On the captured path the Cap fields are tried in order, and the first
                        ' nonzero one wins.
                        If mCONCEPTOS("01").Capturado Then
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                ' DNOM is assigned, not added to, so the captured day count
                                ' replaces whatever the counter held.
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                                ' Cap2 is reached only when Cap1 is zero, and it is used as a
                                ' finished amount with no salary multiplication.
                                mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                            Else
                                mCONCEPTOS("01").Total = 0
                            End If
                        Else
                            ' Only the exact text "NO" selects DNOM days; any other setting pays
                            ' on DVIG days.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DNOM").Total
                            Else
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                            End If
                            ' When the worker has a movement inside the period dates, the period's
                            ' days are split between two daily rates instead of using Cap1.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then 'Altas Bajas Reingresos ...

                                DiasMov = 0

                                ' Example: SueldoDiario 300, DiasMovimiento 5, SalarioAnterior 250
                                ' and DVIG 15 give 300*5 = 1500 plus 250*(15-5) = 2500, so Total
                                ' is 4000. Cap1 still holds the DNOM or DVIG days set just above.
                                mSueldoVigencia = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                mSueldoNuevo = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - mTRABAJADOR.DiasMovimiento)

                                mCONCEPTOS("01").Total = mSueldoVigencia + mSueldoNuevo
                            Else
                                ' With no movement, Total is the days just copied into Cap1 times
                                ' SueldoDiario, so 15 days at 300 gives 4500.
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1   'Renglon flotante
                            End If
                        End If
                        ' Exento is zero, so the whole salary is taxable and Gravado equals Total.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento

                        ' PGR1 is a running sum shared with 01A, 03, 04 and 05, and none of these
                        ' methods resets it.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' The error is shown and swallowed, so the caller carries on with whatever concept
            ' values were written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like p_01_Sueldo for concept 01A, with two differences. A captured Cap1 is already an
    ''' amount. The computed path pays DVIG days at SueldoDiario and adds concept 50's Cap1 on top.
    ''' </summary>
    Public Function p_01A_AsimiladoSalario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'referencia al viejo sueldo
        Dim mViejoSueldo As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Concept 50's Cap1 is read before the branch, but only the computed path
                        ' uses it; a captured 01A ignores it.
                        mViejoSueldo = mCONCEPTOS("50").Cap1
                        If mCONCEPTOS("01A").Capturado Then
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                        Else
                            mCONCEPTOS("01A").Cap1 = mCONCEPTOS("DVIG").Total
                            ' Example: SueldoDiario 200, DVIG 15 and concept 50 Cap1 500 give
                            ' 200*15 + 500 = 3500. Cap1 is overwritten with the DVIG days first,
                            ' so the concept shows the days it paid.
                            mCONCEPTOS("01A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01A").Cap1 + mViejoSueldo
                        End If
                        mCONCEPTOS("01A").Exento = 0
                        mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("01A").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_AsimiladoSalario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes seventh-day pay for concept 02, which is not added to PGR1 here. A captured Cap1 is
    ''' days: they are added to DNOM with += and copied into SEPD.Total with =. Running this twice
    ''' therefore adds the days to DNOM twice.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' Cap2 and Cap3 are fixed amounts, and they leave DNOM and SEPD untouched.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With PagoVigencia "NO" the days come from SEPD.Cap1; otherwise they come
                    ' from SEPD.Total, which a captured 02 may itself have set.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1  'Se modificó para que reflejara la captura de DMD (según señalado por el Cliente)
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total  'Se modificó para que reflejara la captura de DMD (según señalado por el Cliente)
                    End If
                    ' Example: 1 day at SueldoDiario 350 gives 350.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction for concept 02A, made negative by the * -1. DIASF is the shared day counter: a
    ''' captured Cap1 is written into it, and the computed path reads it back. Both paths therefore
    ''' give Total = -days * SueldoDiario. A captured Cap2 or Cap3 is taken as given, sign included.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: 2 days at SueldoDiario 300 gives -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is refreshed from the counter so the concept shows the days it
                    ' deducted.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02B, with DINCAP as the day counter, so 3 days
    ''' at 300 give -900.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02C, with DIASM as the day counter; the result
    ''' is always negative days times SueldoDiario unless Cap2 or Cap3 is captured.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02D, with DIAST as the day counter that a
    ''' captured Cap1 overwrites.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02E, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02F, with DIASP as the day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction for concept 02G. Unlike the other 02 concepts, its captured fields are matched as
    ''' exclusive patterns: only Cap1 means days, only Cap2 means hours, and both Cap1 and Cap2 zero
    ''' means Cap3 is the amount. If the captured fields fit none of these, Total keeps the value it
    ''' had before the call.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02G")
                If .Capturado Then
                    ' And does not short-circuit, so all three comparisons are evaluated each
                    ' time.
                    If .Cap1 <> 0 And .Cap2 = 0 And .Cap3 = 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap1 = 0 And .Cap2 <> 0 And .Cap3 = 0 Then
                        ' Hours are priced at an eighth of the daily wage: SueldoDiario 400 and 4
                        ' hours give 400/8*4 = 200, stored as -200.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap2 * -1
                    ElseIf .Cap1 = 0 And .Cap2 = 0 Then
                        .Total = .Cap3
                    End If
                Else
                    ' The computed path only knows days, so the hours form is available only
                    ' through capture.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02H, with DIASS as the day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02I uses the same day-counter pattern with DIASC. Unlike the other permits it does
    ''' not negate the amount, so 2 days at 300 give +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    ' This calculated amount is positive, the same as for a captured Cap1.
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02P reads only Cap1 when captured, treats it as an amount rather than days, and
    ''' ignores Cap2 and Cap3. The computed path pays DPXP days at SueldoDiario as a positive
    ''' amount. No counter is written back.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
            End With

            mCONCEPTOS("02P").Exento = 0
            mCONCEPTOS("02P").Gravado = mCONCEPTOS("02P").Total - mCONCEPTOS("02P").Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02J, with DIASX as the day counter and a
    ''' negative result.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions for concept 03 ignore Capturado: the first nonzero of Cap1, Cap2 and Cap3
    ''' becomes Total. If all three are zero, Total keeps its prior value, and that value is still
    ''' added to PGR1.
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
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 04 pays a captured Cap1 as units priced at gPARAMS02.CuartosExtras, plus Cap2 as an
    ''' amount on top. Example: 3 units at 120 plus Cap2 50 gives 410.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    ' When Cap1 is zero, Total is not reset, so Cap2 is added to whatever Total
                    ' held before the call.
                    If .Item("04").Cap1 = 0 Then
                    Else
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                    ' The += makes Cap2 accumulate onto Total rather than replace it, so a second
                    ' call adds Cap2 again.
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' A concept that is not captured contributes its existing Total to PGR1 unchanged.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0

                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 05 pays days from the previous period that were not paid then. DPEND holds the day
    ''' count and is cleared on every call. Concept 05 gets a Cap1 and Total only when a count is
    ''' captured or derived.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Clearing DPEND first keeps a stale count from a previous worker or run out of
                ' this calculation.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 zero leaves both DPEND and 05 as they are apart
                    ' from the reset above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' This path applies only when nothing was paid last period and the last
                    ' movement code is "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then  'Por que no consideraba Reingresos y Cambios
                        ' The last movement must fall within the previous period's dates, and both
                        ' ends count.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' With DayOfYear, DateDiff counts calendar days between the two dates.
                            ' A movement on the 10th with the period starting on the 16th gives 6,
                            ' and at SueldoDiario 300 concept 05 becomes 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' If no branch wrote concept 05, its prior Total is what gets added here.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' As in the other methods, the message is shown and the calculation continues with the
            ' values already set.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

End Class
