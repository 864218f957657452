' Computes payroll concept amounts for one worker and one period, each method working on entries
' of mCONCEPTOS looked up by key. A method fills an entry's Total from what was captured (Cap1 as
' a day or unit count, Cap2 and sometimes Cap3 as a direct amount) or, when nothing was captured,
' from a companion counter entry such as DVIG, SEPD or DIASF, then sets Exento and Gravado. The
' methods share state only through that collection: a captured day count is written into its
' counter entry and the uncaptured path reads the counter back, so a counter must be filled before
' the method that reads it runs. Absence-type concepts are stored as negative totals. Each method
' catches its own exceptions and reports them in a MessageBox, so a missing key stops only that
' method and can leave its entry partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' Inside p_05_DiasPendientes the parameter named Operacion hides this field, since Visual
    ''' Basic names ignore case, so that method reads its argument and not this value.
    ''' </summary>
    Private OPERACION As String

    ''' <summary>
    ''' Sets the basic salary entry "01" as days times SueldoDiario. Captured days in Cap1 win over
    ''' a captured amount in Cap2; with neither, Total is 0. Without capture the day count is taken
    ''' from DVIG.Total, e.g. DVIG.Total 15 and SueldoDiario 300 give Cap1 15 and Total 4500. A
    ''' captured Cap1 is assigned to DNOM.Total here while p_02_SeptimoDia adds to it, so this
    ''' method has to run first for DNOM to hold both counts.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) 'Implements I_FORMULARIO.p_01_Sueldo
        Try
            With mTRABAJADOR
                ' Within this inner block the leading dot binds to mCONCEPTOS, so the worker's
                ' salary has to be written out as mTRABAJADOR.SueldoDiario.
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Captured days also become the DNOM count, replacing whatever DNOM
                            ' held before.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' Cap2 is consulted only when Cap1 is zero and is taken as a finished
                            ' amount, not multiplied by salary.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Without a capture on "01", the day count comes from DVIG.Total and is
                        ' stored back into Cap1 so later readers see the days used.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        End If

                    End If
                    ' No part of the salary is exempt, so Gravado ends equal to Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With

        Catch exc As Exception
            ' The error is shown to the user and swallowed, so the caller continues with whatever
            ' this entry held when the exception occurred.
            MessageBox.Show("p_01_SUELDO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry "02" as days times SueldoDiario. A captured Cap1 is added to DNOM.Total,
    ''' which p_01_Sueldo may have just set, and also replaces SEPD.Total, so later readers of SEPD
    ''' see the captured days. Cap2 is a direct amount used only when Cap1 is zero. Without capture
    ''' the day count comes from SEPD, e.g. SEPD.Cap1 1 and SueldoDiario 300 give 300 when
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Only the exact value "NO" selects SEPD.Cap1; any other PagoVigencia value
                    ' uses SEPD.Total as the day count.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Exento is fixed at 0, so the whole Total is Gravado.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02_SeptimoDia : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "02A" is a deduction tied to the DIASF day counter, and p_02B through p_02G repeat
    ''' this scheme with their own counters. Captured days in Cap1 are copied to DIASF and charged
    ''' as a negative amount: 2 days at SueldoDiario 300 give -600. A captured Cap2 is a direct
    ''' amount. Without capture, DIASF.Total supplies both Cap1 and Total, so that counter must be
    ''' filled before this runs.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Writing the counter keeps DIASF in step with the captured days for any
                        ' method that reads it later.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces captured totals negative whatever sign was typed: Cap2 500 becomes
                    ' -500, and Cap1 -2 at 300, which the line above turns into 600, also ends as
                    ' -600. A zero total is left as is.
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    ' This path has no sign check, so the result's sign follows DIASF.Total; a
                    ' positive count yields a negative total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                ' With Exento 0, Gravado carries the same negative value as Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction scheme as p_02A_FaltaInjust with DINCAP as the day counter: captured Cap1
    ''' days are written to DINCAP, and uncaptured runs read DINCAP back, e.g. 3 days at 250 give
    ''' -750.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Captured amounts are made negative, so a Cap2 of 400 is stored as -400.
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02B_IncapEG : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction scheme of p_02A_FaltaInjust keyed on DIASM: a captured Cap1 sets DIASM.Total,
    ''' while an uncaptured run multiplies DIASM.Total by SueldoDiario and negates it.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' As in the other deductions, only captured totals pass through this sign
                    ' check.
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction scheme of p_02A_FaltaInjust with DIAST as the counter; 1 day at SueldoDiario 400
    ''' gives Cap1 1 and Total -400.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02D_IncapRT : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction scheme of p_02A_FaltaInjust using DIASO as the day counter, written on capture and
    ''' read otherwise.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction scheme of p_02A_FaltaInjust with DIASP as the counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        ' A Cap2 amount of -120 passes the sign check below unchanged, while 120
                        ' is turned into -120.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction scheme of p_02A_FaltaInjust counting in DIASR; Cap1 is charged in units of
    ''' SueldoDiario, so 0.5 at 300 gives -150.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = (.Total * (-1))
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02G_Retardos : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "02H" follows the day-counter scheme with DIASS, but a captured Cap1 of zero falls
    ''' back to Cap2 and then Cap3 as direct amounts, and captured totals get no sign check: a Cap3
    ''' of 200 is stored as 200, while Cap1 2 at 300 gives -600.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture DIASS.Total drives both Cap1 and the negated Total.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02H_Suspendido : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Permit item "02I", with DIASC as the day counter. Captured days and DIASC days are both
    ''' paid, positive, at SueldoDiario.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASC.Total, so the counter matches what was
                        ' paid here.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured runs depend on DIASC having been filled earlier; 2 days at 300
                    ' give 600.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "02P" pays days positively with DPXP as its counter: captured Cap1 days are stored in
    ''' DPXP.Total and multiplied by SueldoDiario, Cap2 is a direct amount, and without capture
    ''' DPXP.Total gives the days, e.g. 5 at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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
        Catch exc As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "03" treats Cap1 as an amount, not a day count. When nothing was captured, Total keeps
    ''' the value it held on entry and only Exento and Gravado are recomputed from it.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones
        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "04" is quantity times gPARAMS02.CuartosExtras when captured (3 at a rate of 150 give
    ''' 450) or a direct Cap2 amount; otherwise quantity and cost come from
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker, company and period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras
        Dim mTABLA As New DataTable
        Try
            With mCONCEPTOS
                Dim mROW_CUARTOS As DataRow

                Dim mCOSTO_TOTAL As Double = 0
                Dim mCUARTOS As Integer = 0

                ' Total starts at 0, so when the calculation returns Nothing the entry ends at 0
                ' with its Cap1 left untouched.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    ' Keys are trimmed and the form key upper-cased before the lookup; the rate
                    ' from gPARAMS02.CuartosExtras is passed along.
                    mTABLA = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If mTABLA IsNot Nothing Then
                        ' Only the first row is read. A table with no rows leaves both locals at
                        ' 0, which then clears Cap1 and Total.
                        If mTABLA.Rows.Count > 0 Then
                            mROW_CUARTOS = mTABLA.Rows.Item(0)
                            ' DBNull columns count as 0; COSTO_TOTAL becomes the amount and
                            ' TOTAL_CUARTOS the quantity stored in Cap1.
                            mCOSTO_TOTAL = IIf(Not IsDBNull(mROW_CUARTOS("COSTO_TOTAL")), mROW_CUARTOS("COSTO_TOTAL"), 0)
                            mCUARTOS = IIf(Not IsDBNull(mROW_CUARTOS("TOTAL_CUARTOS")), mROW_CUARTOS("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = mCUARTOS
                        .Item("04").Total = mCOSTO_TOTAL
                    End If
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes pending days DPEND and their pay in entry "05". Both totals are reset first, so any
    ''' path that sets nothing leaves 0. A captured DPEND Cap1 has priority, next a captured "05"
    ''' Cap1 taken as an amount; only with neither captured and Operacion "N" are days derived from
    ''' dates.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) 'Implements I_FORMULARIO.p_05_DiasPendientes
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND with Cap1 0 gives 0 days and 0 pay, without falling through to
                ' the other sources.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Automatic days apply only when Operacion trims to "N"; any other
                        ' operation leaves 0.
                        If Operacion.Trim = "N" Then
                            ' Needs PercPeriodoAnt of 0 and a last movement "A" or "R"; if that
                            ' fails, the Else below tries the hire date instead, which needs a
                            ' blank movement.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                '' SI EXISTE DATO EN LA FECHA DE ULTIMO MOVIMIENTO SE CALCULA DE ACUERDO A ESA FECHA
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' Days from the last movement to the start of this period: a
                                    ' movement on the 10th and a period starting on the 16th give
                                    ' 6 days, paid as 6 times SueldoDiario, e.g. 1800 at 300. The
                                    ' movement date must lie inside the previous period, or
                                    ' nothing is set.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement date after the period start would give a negative
                                    ' count, which is clamped to 0.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento.Trim = "") Then
                                    ' Same calculation measured from FechaIngreso, used when the
                                    ' hire date falls inside the previous period.
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                        If .Item("DPEND").Total < 0 Then
                                            .Item("DPEND").Total = 0
                                        End If
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Exento 0 leaves the whole pending-days pay in Gravado.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "06" takes Cap1 as an amount when captured and otherwise keeps its incoming Total.
    ''' Unlike the other entries, the whole Total goes to Exento and Gravado is 0, e.g. 350 gives
    ''' Exento 350 and Gravado 0.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & exc.Message)
        End Try
    End Function
End Class
