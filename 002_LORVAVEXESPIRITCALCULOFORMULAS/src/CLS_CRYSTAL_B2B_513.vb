' Works out one worker's pay concepts for a payroll period by writing Cap1, Total, Exento and
' Gravado into entries of the shared mCONCEPTOS collection, looked up by code. Most methods follow
' one pattern: a captured entry takes its days or amount from Cap1, Cap2 or Cap3, while an
' uncaptured one reads a day count from a counter entry such as DVIG, SEPD or DIASF and multiplies
' it by the daily wage. The day counters and the PGR1 running total are shared state, so order
' matters: counters must be filled before uncaptured entries read them, and PGR1 must start at
' zero, since salary, fees, commissions and extra quarters add to it with +=. No method assigns a
' return value, and any exception is shown in a message box and swallowed, leaving whatever was
' written before the failure.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULO

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO


#Region "CONCEPTOS GRAVABLES Y NO GRAVABLES"
    Private OPERACION As String
    ''' <summary>
    ''' Salary concept 01. A captured entry uses Cap1 as days worked (Total = days × SueldoDiario)
    ''' or, failing that, Cap2 as a fixed amount. An uncaptured entry takes its days from DVIG. For
    ''' example, with SueldoDiario 300 and Cap1 15, Total is 4500 and DNOM becomes 15. The modo
    ''' argument does not change the result.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try

            Dim CPT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS ' CONCEPTOS
                '01
                If .Item("01").Capturado Then

                    ' Cap1 wins over Cap2 when both are filled, so a captured amount in Cap2 only
                    ' counts when Cap1 is zero.
                    If .Item("01").Cap1<>0 Then

                        ' DNOM is overwritten here while p_02_SeptimoDia adds to it, so this
                        ' method has to run before the seventh-day one or those days are lost.
                        .Item("DNOM").Total = .Item("01").Cap1 'Dias Reales en periodo, no siempre igual a Duracion, tambien considerando DAI
                        .Item("01").Total = CPT.SueldoDiario * .Item("01").Cap1
                    ElseIf  .Item("01").Cap2<>0 then
                        .Item("01").Total = .Item("01").Cap2

                    Else
                        ' A captured entry with zero in both Cap1 and Cap2 pays nothing, rather
                        ' than falling back to DVIG.
                        .Item("01").Total = 0.0
                    end If

                else
                    ' Both branches copy DVIG's total into Cap1 and price it at the daily wage, so
                    ' DVIG's Capturado flag does not change the result.
                    If .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = CPT.SueldoDiario * .Item("01").Cap1
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = CPT.SueldoDiario * .Item("01").Cap1
                    End If

                 End If


                ' With Exento fixed at zero, the whole total is taxable (Gravado equals Total).
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                ' The caller must have reset PGR1 beforehand, and must call this method only once
                ' per run, or the salary is counted twice.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fees concept 01A. A captured entry's Cap1 is taken as the amount. Otherwise the full
    ''' SueldoMensual is paid, with no proration by days in the period.
    ''' </summary>
    Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' PGR1 is added before Exento and Gravado are set, which is harmless because Total
                ' is already final at this point.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento =0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01B is only set when captured. An uncaptured entry keeps whatever Total it already
    ''' held, and that value is still added to PGR1.
    ''' </summary>
    Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento =0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day pay, concept 02. A captured Cap1 is days priced at SueldoDiario and is also
    ''' recorded in DNOM and SEPD; Cap2 or Cap3 act as fixed amounts. An uncaptured entry reads its
    ''' day count from SEPD. Unlike 01, this concept is not added to PGR1.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1<>0 Then
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario
                        ' Adds to the days set by salary: for example, 12 salary days plus 2
                        ' seventh days leave DNOM at 14.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1      
                        ' SEPD's Total is replaced, not added to, so only the latest captured
                        ' seventh-day count is kept there.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1 'se adiciona el 7D consumido para el calculo proporcional de vac. P%
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else ' CALCULO 7D POR VIGENCIA LABORAL
                    ' The check is an exact, case-sensitive match on "NO". In that case the day
                    ' count comes from SEPD's Cap1; any other setting uses SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = (.Cap1) * mTRABAJADOR.SueldoDiario
                End If
                ' These two lines reach the same "02" entry that the With block already holds.
                mCONCEPTOS.Item("02").Exento =0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences, concept 02A, stored as a negative amount. Captured Cap1 days are
    ''' recorded in DIASF and priced at SueldoDiario × -1; for example, 3 days at 250 gives -750.
    ''' Cap2 and Cap3 are stored as entered, without the -1 factor. An uncaptured entry reads its
    ''' days back from DIASF.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1              
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both branches apply the same formula, so reaching 15 or more days does not
                    ' change the amount.
                    If     mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity concept 02B follows the 02A pattern, with DINCAP as its day counter. Captured
    ''' days are written to DINCAP, and uncaptured runs price DINCAP's total as a negative amount.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' An uncaptured entry with DINCAP at zero gives a total of zero.
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity concept 02C uses the same negative pattern, keyed on the DIASM counter.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1         
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity concept 02D uses the same negative pattern, keyed on the DIAST counter.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1        
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E follows the negative day-deduction pattern, with DIASO holding the days.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1<>0 Then    
                        mCONCEPTOS.Item("DIASO").Total = .Cap1    
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid leave concept 02F follows the negative pattern, using DIASP as its counter. For
    ''' example, 2 days at 400 gives -800.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02G treats Cap1 as whole days, not minutes or hours, deducting days × SueldoDiario
    ''' and recording them in DIASR.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1                               
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension concept 02H follows the negative pattern, with DIASS as its counter.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid leave concept 02I keeps a positive sign. Days from Cap1 or DIASC are paid at
    ''' SueldoDiario with no -1 factor, so 2 days at 400 gives 800.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1               
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave concept 02P differs from its neighbours. A captured Cap1 is taken as an
    ''' amount, not days, and Cap2 and Cap3 are ignored. An uncaptured entry prices the days in
    ''' DPXP, and no day counter is written back.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1<>0 Then
                        .Total = (.Cap1)
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02J deducts days at the daily wage with a negative sign, using DIASX as its day
    ''' counter.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1<>0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1               
                        .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2<>0 Then
                        .Total = .Cap2
                    ElseIf .Cap3<>0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento =0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions concept 03 ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' If all three are zero, the earlier Total is left as it was and still added to PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If     .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else If     .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                Else If     .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento =0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters, concept 04. A captured entry prices Cap1 quarters at the
    ''' gPARAMS02.CuartosExtras rate and adds Cap2 as an amount; for example, 8 quarters at 50 plus
    ''' 100 gives 500. An uncaptured entry takes the count and cost from the first row of a
    ''' calculated table for the worker and the period.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,                               ByVal mPERIODO As CLS_PERIODO,                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The new table is only a placeholder; in the uncaptured path it is replaced by the
        ' calculation's result.
        Dim mTABLA As DataTable = New DataTable

        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CPT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim rwRegistro As DataRow
            Dim impCuartos = 0.0
            Dim CuartosTotal As Integer = 0
            ' Resetting Total first keeps Cap2 from stacking on an old value, and leaves zero if
            ' the query returns Nothing.
            mCONS("04").Total = 0.0

            If mCONS.Item("04").Capturado = True Then

                    mCONS("04").Total = mCONS.Item("04").Cap1 * gPARAMS02.CuartosExtras

                mCONS.Item("04").Total += mCONS.Item("04").Cap2
            Else

                ' The company, worker and form keys are trimmed, and the form key is also
                ' upper-cased, before the query runs, so stray spaces or lower case in them do not
                ' reach it.
                mTABLA = CALCULO.CLS_CALCULO.CalculoCuartosExtras(CPT.ClaveCompania.Trim, CPT.Clave.Trim, mPER.FechaInicial, mPER.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                If mTABLA IsNot Nothing Then
                        ' Only the first row is read. DBNull in either column falls back to zero.
                        If mTABLA.Rows.Count > 0 Then
                            rwRegistro = mTABLA.Rows(0)
                            ' Option Strict Off lets the Object returned by IIf convert implicitly
                            ' into the Double and Integer locals.
                            impCuartos = IIf(Not IsDBNull(rwRegistro.Item("COSTO_TOTAL")), rwRegistro.Item("COSTO_TOTAL"), 0)
                            CuartosTotal = IIf(Not IsDBNull(rwRegistro.Item("TOTAL_CUARTOS")), rwRegistro.Item("TOTAL_CUARTOS"), 0)
                        End If
                        ' This runs even when the table has no rows, so Cap1 and Total both become
                        ' zero. When the table is Nothing, Cap1 keeps its previous value.
                        mCONS("04").Cap1 = CuartosTotal
                        mCONS("04").Total = impCuartos
                    End If

                End If
                ' Extra quarters count toward PGR1 whether they were captured or calculated.
                mCONS.Item("PGR1").Total += mCONS.Item("04").Total
                mCONS.Item("04").Exento =0
                mCONS.Item("04").Gravado = mCONS.Item("04").Total - mCONS.Item("04").Exento

        Catch ex As Exception
            ' If the lookup throws, the message is shown and PGR1 is not updated for this concept.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#End Region


End Class
