' Fills in the Total, Exento and Gravado values of single entries in a CLS_COLLECTION_CONCEPTOS
' for one CLS_TRABAJADORc, with one concept code per method. Most methods choose between two
' modes. In the captured mode, values typed into Cap1, Cap2 or Cap3 decide the amount. In the
' automatic mode, a day count held in another entry is multiplied by SueldoDiario. The entries are
' shared state: some methods write counters such as DNOM, SEPD or the day counters that others
' read, and several add their Total into PGR1, so the order and number of calls per worker change
' the results. Every method sets Exento to 0 and Gravado to Total minus Exento, returns Nothing,
' and reports any exception in a message box instead of passing it on.
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.DATOS
Imports System.Data

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Computes entry 01 and adds it to PGR1. When captured, a non-zero Cap1 is a day count that is
    ''' also written to DNOM and paid at SueldoDiario. Otherwise a non-zero Cap2 is a fixed amount,
    ''' and failing both the Total is 0. When not captured, the day count comes from DVIG.Total.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ''CAPTURADO''
                    If .Item("01").Capturado Then
                        ' Cap1 has priority: Cap2 is consulted only when Cap1 is exactly 0, so
                        ' filling both uses the day count and ignores the amount.
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned, not added to, so any days already accumulated
                            ' there are replaced; p_02_SeptimoDia adds to DNOM, and its days
                            ' survive only if it runs after this method.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' Example: Cap1 = 7 and SueldoDiario = 300 give Total = 2100; with
                            ' Exento 0, Gravado is also 2100, and PGR1 grows by 2100.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' Cap2 is taken as a finished amount, not multiplied by the daily
                            ' wage, and DNOM is left unchanged.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ''VIGENCIA'' y ''1=AUTOMATICO''
                        If .Item("DVIG").Capturado Then
                            ' Whether or not DVIG was captured, its Total is copied into Cap1, so
                            ' DVIG must already hold the day count when this runs; any value
                            ' previously in Cap1 is overwritten.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ''EXENTO''
                    .Item("01").Exento = 0
                    ''GRAVADO''
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ''MONTO''
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' PGR1 is updated as the last step, so a failure anywhere earlier leaves PGR1 without
            ' this entry's amount even if entry 01 already holds a new Total.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 01A from either a captured amount in Cap1 or the worker's SueldoMensual, and
    ''' adds it to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' When captured, Cap1 is the amount itself rather than a day count, and Cap2 and
                ' Cap3 are not consulted; a captured Cap1 of 0 yields a Total of 0.
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' No day count is applied: the full SueldoMensual is used, and mPERIODO is not
                    ' read.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 accumulates with +=, so each call adds again; calling this twice for the
                ' same worker counts the amount twice. Setting Exento and Gravado afterwards does
                ' not matter here, because PGR1 reads only Total.
                .Item("PGR1").Total += .Item("01A").Total
                ''EXENTO''
                .Item("01A").Exento = 0
                ''GRAVADO''
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets entry 01B only from a captured Cap1; there is no automatic calculation.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ''CAPTURADO''
                If .Item("01B").Capturado Then
                    ' When the entry is not captured, nothing is assigned, so Total keeps whatever
                    ' value the entry already carried and Gravado copies that value.
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ''EXENTO''
                .Item("01B").Exento = 0
                ''GRAVADO''
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02. When captured, a non-zero Cap1 is a day count paid at SueldoDiario and
    ''' recorded in DNOM and SEPD; otherwise Cap2 or Cap3 is used as an amount. When not captured,
    ''' the day count is read from SEPD, with gPARAMS02.PagoVigencia deciding which field is used.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' The With block binds entry 02, so bare members such as .Total and .Cap1 refer to it,
            ' while other entries are reached through mCONCEPTOS explicitly.
            With mCONCEPTOS.Item("02")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is added to rather than assigned: if DNOM already holds 6 and Cap1
                        ' is 1, DNOM becomes 7.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so any later reader of
                        ' SEPD sees this count instead of the earlier one.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are finished amounts, taken in that order of priority;
                        ' neither one touches DNOM or SEPD.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ''AUTOMATICO''
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Only the value "NO" selects SEPD.Cap1; any other PagoVigencia value
                        ' takes SEPD.Total instead.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Cap1 now shows which day count was used. Example: 1 day with SueldoDiario
                    ' 300 gives Total 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ''EXENTO''
                mCONCEPTOS.Item("02").Exento = 0
                ''GRAVADO''
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            ' The message names the method, so a failed concept can be identified from the dialog
            ' while the run carries on.
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02A as a deduction. A captured day count in Cap1 is recorded in DIASF and
    ''' charged at SueldoDiario with a negative sign, and Cap2 or Cap3 is taken as an amount. When
    ''' not captured, the days come from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        ' The day counter is written only when days are captured through Cap1;
                        ' amounts entered in Cap2 or Cap3 leave DIASF as it was.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the entry reduce pay: 2 days at SueldoDiario 250
                        ' give Total -500, and Gravado is also -500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are used without the sign change, so an amount meant to
                        ' reduce pay has to be entered as a negative number.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' In automatic mode the flow is reversed: DIASF is the source, Cap1 is
                    ' overwritten with it, and Total is those days times SueldoDiario, negated.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02B in the same way as p_02A_FaltaInjust, with DINCAP as the day counter:
    ''' captured days are written to DINCAP and charged negatively, and otherwise DINCAP supplies
    ''' the days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        ' Afterwards DINCAP holds the same day count as Cap1, for any later code
                        ' that reads DINCAP.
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
                    ' Example: DINCAP.Total 3 with SueldoDiario 200 sets Cap1 to 3 and Total to
                    ' -600.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02C as a negative day-based amount, using DIASM as the day counter both
    ''' written in captured mode and read in automatic mode.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' A captured Cap1 of 4 with SueldoDiario 150 stores 4 in DIASM and gives
                        ' Total -600.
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
                    ' A DIASM of 0 gives a Total of 0, so the entry then has no effect on Gravado.
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02D as a negative day-based amount, with DIAST as the day counter it writes
    ''' when days are captured and reads otherwise.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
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
                    ' Example: DIAST.Total 2 and SueldoDiario 310 give Cap1 2 and Total -620.
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02E as a negative day-based amount, with DIASO as its day counter; captured
    ''' amounts in Cap2 or Cap3 are kept as entered.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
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
                    ' Example: DIASO.Total 1 with SueldoDiario 280 gives Total -280.
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02F as a negative day-based amount, with DIASP as its day counter in both
    ''' modes.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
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
                    ' Fractional day counts are allowed by the arithmetic: DIASP 0.5 at
                    ' SueldoDiario 300 gives Total -150.
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02G as a negative amount: each unit counted in DIASR costs one SueldoDiario,
    ''' whether the count is captured in Cap1 or read from DIASR.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    ' Example: DIASR.Total 1 and SueldoDiario 260 give Total -260.
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes entry 02H as a negative day-based amount, with DIASS as the day counter it writes
    ''' in captured mode and reads in automatic mode.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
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
                    ' Example: DIASS.Total 5 with SueldoDiario 200 give Cap1 5 and Total -1000.
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02I like the other day-based methods, with DIASC as the counter, but without
    ''' the negative sign, so the amount adds to pay.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        ' The captured days are stored in DIASC and paid at the daily wage, as
                        ' in the automatic case.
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
                    ' Example: DIASC.Total 2 with SueldoDiario 300 give Total 600.
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02P. A captured Cap1 is the amount itself, and Cap2 and Cap3 are ignored. In
    ''' automatic mode the days come from DPXP and are paid at SueldoDiario. DPXP is only read here,
    ''' never written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
                    If .Cap1 <> 0 Then
                        ' Unlike the day-based methods, a captured Cap1 is copied as money: Cap1 =
                        ' 1500 gives Total 1500 whatever SueldoDiario is.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    ' Example: DPXP.Total 5 with SueldoDiario 300 gives Total 1500, a positive
                    ' amount.
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 02J as a negative day-based amount, with DIASX as the day counter shared
    ''' between the two modes.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                ''CAPTURADO''
                If .Capturado Then
                    ''CANTIDAD NORMAL''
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
                    ' Example: DIASX.Total 6 at SueldoDiario 250 gives Total -1500.
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ''EXENTO''
                .Exento = 0
                ''GRAVADO''
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes entry 03 from whichever of Cap1, Cap2 and Cap3 is first non-zero, without looking
    ''' at Capturado, and adds the result to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ''CAPTURADO''
                If .Item("03").Cap1 <> 0 Then
                    ' All three fields are amounts, and the first non-zero wins: Cap1 0, Cap2 800
                    ' and Cap3 50 give Total 800.
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' If all three are 0, the Total held before the call is kept and still added to
                ' PGR1; because of the +=, a second call for the same worker adds it again.
                .Item("PGR1").Total += .Item("03").Total
                ''EXENTO''
                .Item("03").Exento = 0
                ''GRAVADO''
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            ' PGR1 is updated before Exento and Gravado, so a failure in those last steps leaves
            ' PGR1 already incremented.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 04. In captured mode it prices Cap1 units at gPARAMS02.CuartosExtras and adds
    ''' Cap2. Otherwise it takes a unit count and cost total from the first row returned by
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker and period. Both modes add the result to
    ''' PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim ldt As New System.Data.DataTable
        Try
            With mCONCEPTOS
                Dim ldr As DataRow
                Dim lnCostoTotal As Double = 0
                Dim lnCantidadTotal As Integer = 0
                ' With this reset, Total is 0 rather than an earlier value when the automatic call
                ' returns Nothing; the captured branch overwrites it anyway.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Example: Cap1 3 with CuartosExtras 40 and Cap2 15 gives Total 3 × 40 + 15 =
                    ' 135.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' Both worker keys are trimmed and the form key is trimmed and upper-cased
                    ' before the call, and the period's FechaInicial and FechaFinal bound the
                    ' dates passed in.
                    ldt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                     mTRABAJADOR.Clave.Trim,
                                                     mPERIODO.FechaInicial,
                                                     mPERIODO.FechaFinal,
                                                     gPARAMS02.CuartosExtras,
                                                     gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    If ldt IsNot Nothing Then
                        ' Only the first row is read; any further rows are ignored.
                        If ldt.Rows.Count > 0 Then
                            ldr = ldt.Rows(0)
                            ' A DBNull COSTO_TOTAL becomes 0, so a row without a cost yields Total
                            ' 0.
                            lnCostoTotal = CType(IIf(Not IsDBNull(ldr.Item("COSTO_TOTAL")), ldr.Item("COSTO_TOTAL"), 0), Double)
                            ' If TOTAL_CUARTOS holds a fractional number, CType rounds it to a
                            ' whole number with halves going to even, so 2.5 becomes 2.
                            lnCantidadTotal = CType(IIf(Not IsDBNull(ldr.Item("TOTAL_CUARTOS")), ldr.Item("TOTAL_CUARTOS"), 0), Integer)
                        End If
                        ' This runs whenever a table came back, even with no rows, so an empty
                        ' result sets Cap1 and Total to 0; a Nothing result leaves Cap1 untouched.
                        .Item("04").Cap1 = lnCantidadTotal
                        .Item("04").Total = lnCostoTotal
                    End If
                End If
                ' Both the captured and the computed amounts feed PGR1, with the same double
                ' counting on repeated calls as the other PGR1 methods.
                .Item("PGR1").Total += .Item("04").Total
                ''EXENTO''
                .Item("04").Exento = 0
                ''GRAVADO''
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            ' A failure inside CalculoCuartosExtras also lands here, leaving Total at the 0 set by
            ' the reset and PGR1 unchanged.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
