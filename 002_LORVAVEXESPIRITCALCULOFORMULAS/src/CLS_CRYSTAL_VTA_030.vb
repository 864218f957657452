' Computes the earnings and day-based pay adjustments of one worker for one payroll period, one
' function per concept code, by reading and writing entries of the concepts collection in place.
' Each function returns Nothing, so its results exist only in those entries. Most functions share
' one shape: a captured concept treats a nonzero Cap1 as days times SueldoDiario and otherwise
' takes Cap2 or Cap3 as a fixed amount, while an uncaptured one takes its days from a counter
' concept such as DVIG, DIASF or DINCAP. The day-based totals of 02A to 02H and 02J are negative
' so they subtract from pay, while 02I and 02P stay positive. Salary, fees, commissions and extra
' rooms add into the shared PGR1 accumulator with +=, so calling one of them twice without
' resetting PGR1 counts its amount twice.
Imports System.Data
Imports System.Windows.Forms
Imports CN_Negocios
Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO
    Dim OPERACION As String

#Region "SECCION DE PERCEPCIONES "


    ''' <summary>
    ''' Because the inner With is mCONCEPTOS, every .Item here reads the concepts collection, not
    ''' the worker. A captured nonzero Cap1 is days, so 15 days at 300.00 gives 4500.00. Otherwise a
    ''' nonzero Cap2 is the amount itself, and with both zero the total is 0.
    ''' </summary>
    Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        'Variables para decremento y incremento
        Dim INCREMENTO As Double
        Dim DECREMENTO As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim p As CLS_PERIODO = mPERIODO
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to. p_02_SeptimoDia adds its own
                            ' days to DNOM with +=, so it has to run after this function for DNOM
                            ' to hold both counts.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Uncaptured salary takes its days from DVIG.Total and writes them back
                        ' into Cap1, so the days recorded for concept 01 match the days that were
                        ' paid.
                        If .Item("DVIG").Capturado = True Then
                            'si hubo vigencia en el periodo
                            .Item("01").Cap1 = .Item("DVIG").Total
                            'multiplica el sueldo por los dias de vigencia
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            'si no hubo vigencia en el periodo
                            .Item("01").Cap1 = .Item("DVIG").Total
                            'multiplica el sueldo por los dias de vigencia
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        End If

                    End If

                    .Item("01").Exento = 0
                    .Item("01").Gravado = _
                    .Item("01").Total - .Item("01").Exento

                    ' The salary total is added whichever branch produced it, including a total of
                    ' 0.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed. The caller then continues with whatever values of
            ' 01, DNOM and PGR1 were written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' With mTRABAJADOR is the innermost block, so .SueldoMensual on the uncaptured path is the
    ''' worker's monthly salary, taken whole without any proration by days. A captured Cap1 replaces
    ''' it as a fixed amount.
    ''' </summary>
    Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = _
                    mCONCEPTOS.Item("01A").Total - mCONCEPTOS("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured concept sets Total, from Cap1. When it is not captured, whatever Total 01B
    ''' already holds is kept and is still added to PGR1.
    ''' </summary>
    Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = _
                .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays rest days at SueldoDiario. A captured nonzero Cap1 also adds those days into DNOM and
    ''' sets SEPD.Total, while Cap2 or Cap3 are taken as amounts and touch neither counter. Unlike
    ''' 01, this concept is not added into PGR1 here.
    ''' </summary>
    Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' gPARAMS02.PagoVigencia chooses where the days come from: "NO" reads
                    ' SEPD.Cap1 and any other value reads SEPD.Total. One day at 300.00 gives
                    ' 300.00.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts days at SueldoDiario. A captured Cap1 of 2 at 300.00 stores 2 in DIASF and gives
    ''' -600.00. Cap2 or Cap3 are stored with the sign they were captured with, without negation.
    ''' </summary>
    Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured, the days come from DIASF.Total and are copied into Cap1, so the
                    ' captured and computed cases fill the same fields.
                    .Cap1 = mCONCEPTOS("DIASF").Total

                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = -(mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario)
                    Else
                        .Total = -(mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario)
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same deduction shape as 02A, with DINCAP as the day counter. A captured Cap1
    ''' replaces whatever count DINCAP held, and an uncaptured run reads DINCAP back into Cap1.
    ''' </summary>
    Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = -(mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses DIASM as the day counter in the same deduction shape. For example, 7 days at 250.00
    ''' gives -1750.00, and a captured Cap1 of 7 also sets DIASM to 7.
    ''' </summary>
    Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = -(mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIAST as the day counter in the same deduction shape. Captured days overwrite DIAST,
    ''' and uncaptured days are read from it into Cap1 before the negative total is formed.
    ''' </summary>
    Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = -(mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIASO as the day counter. Multiplying by -1 yields the same negative total that the
    ''' other functions get with a unary minus, so 2 days at 300.00 still gives -600.00.
    ''' </summary>
    Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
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
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIASP as the day counter in the same deduction shape. Cap2 and Cap3 are taken as
    ''' captured, so they reduce pay only if they were entered as negative amounts.
    ''' </summary>
    Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = -(mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Each unit of Cap1 or DIASR deducts one full SueldoDiario: 3 at 300.00 gives -900.00.
    ''' Captured Cap1 is written to DIASR for later reads.
    ''' </summary>
    Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = -(mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIASS as the day counter in the same deduction shape. The uncaptured path copies DIASS
    ''' into Cap1 and negates its product with SueldoDiario.
    ''' </summary>
    Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = -(mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as the deductions, but the day-based total is positive: 3 days at 300.00
    ''' gives 900.00. Captured days are stored in DIASC, and uncaptured days are read from it.
    ''' </summary>
    Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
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
    ''' A captured Cap1 is days paid at the daily salary, and Cap2 and Cap3 are ignored. Without
    ''' capture, DPXP days are paid the same way as a positive amount: 5 days at 300.00 gives 1500.00.
    ''' </summary>
    Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP is only read here. Unlike the other day concepts, a captured Cap1 is
                    ' not written back to a counter.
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
    ''' Uses DIASX as the day counter in the same negative deduction shape: 4 days at 300.00 gives
    ''' -1200.00, and a captured Cap1 of 4 sets DIASX to 4.
    ''' </summary>
    Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = -(.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = -(mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check here. The first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' amount, so Cap1 of 0 and Cap2 of 1200.00 gives 1200.00. If all three are zero, Total keeps
    ''' the value it already held, and that value is added to PGR1.
    ''' </summary>
    Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim dtrow As DataRow
                        Dim _PgrCuarto As Double = 0 'Total de pago de cuartos extras
                        Dim _CantCuartos As Integer = 0 'Cantidad de cuartos extras pagados

                        ' Total is cleared first, so a lookup that returns Nothing leaves the
                        ' concept at 0 rather than at an earlier amount.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado Then 'Sí el concepto 04 fué capturado
                            'Total igual al monto por la cantidad de cuartos extras pagados
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ' Cap2 is an amount added on top of the count product. With Cap1 of 3,
                            ' gPARAMS02.CuartosExtras of 250.00 and Cap2 of 100.00, the total is
                            ' 850.00.
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else 'Si no fue capturado
                            ' The innermost With is mPERIODO, so .FechaInicial and .FechaFinal are
                            ' the period's dates. The worker's company and key are trimmed, and
                            ' the form key is upper-cased and trimmed before the lookup.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' Only the first row is read, and a DBNull in either column
                                    ' becomes 0. With an empty table, both Cap1 and Total end as
                                    ' 0, but when dt is Nothing, Cap1 keeps its prior value.
                                    dtrow = dt.Rows(0)
                                    _PgrCuarto = IIf(IsDBNull(dtrow("COSTO_TOTAL")) = False, dtrow("COSTO_TOTAL"), 0)
                                    _CantCuartos = IIf(IsDBNull(dtrow("TOTAL_CUARTOS")) = False, dtrow("TOTAL_CUARTOS"), 0)
                                End If
                                mCONCEPTOS.Item("04").Cap1 = _CantCuartos 'Captura total de cuartos extras
                                mCONCEPTOS.Item("04").Total = _PgrCuarto 'Total a pagar de cuartos extras
                            End If
                        End If
                        ' PGR1 receives concept 04 whichever path was taken, including the 0 left
                        ' when the lookup returns Nothing.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0 'Exento en cero
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


#End Region

End Class
