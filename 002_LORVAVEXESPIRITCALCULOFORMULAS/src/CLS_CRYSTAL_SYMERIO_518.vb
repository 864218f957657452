' Computes payroll concepts for one worker and period, each function reading and writing entries
' of the shared concept collection keyed by codes such as "01", "DNOM" or "PGR1", and returning no
' value. Each concept follows one pattern: when the entry is flagged as captured its Cap1, Cap2 or
' Cap3 fields drive the Total, otherwise the Total is derived from a day counter held in another
' entry or from worker data, and then Exento is set to zero and Gravado equals Total. Earnings add
' their Total into the PGR1 accumulator, while the absence and incapacity concepts produce
' negative totals and leave PGR1 alone. Call order matters because some functions overwrite
' counters that others add to, and every error is caught and shown in a message box rather than
' raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CALCULO
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Salary: days times the worker's daily wage, or a captured amount, added to PGR1; it assigns
    ''' DNOM outright, so it must run before p_02_SeptimoDia, whose addition to DNOM would otherwise
    ''' be overwritten.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try


            ' The inner With on mCONCEPTOS hides the worker, so every .Item below refers to the
            ' concept collection and the worker is named explicitly where its daily wage is
            ' needed.
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured entry chooses its source in priority order: Cap1 as a number of
                    ' days, else Cap2 as a ready amount, else zero.
                    If .Item("01").Capturado Then
                        ' Captured days become the DNOM day count and are priced at the daily
                        ' wage, e.g. 15 days at 300 gives a Total of 4500.
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        ' Cap2 is copied as an amount without multiplication and DNOM is left
                        ' unchanged in this case.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        ' Whether or not DVIG is captured, the days are taken from DVIG's Total
                        ' and priced at the daily wage; Cap1 is overwritten so it shows the days
                        ' used.
                        If .Item("DVIG").Capturado Then

                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        End If
                    End If

                    ' Salary is fully taxable: Exento is zero, so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is only added to here, never reset, so running this function twice for
                    ' the same worker counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' On any error the remaining assignments are skipped, the message is shown, and the
            ' concept keeps whatever partial values were already written.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fees: a captured Cap1 amount, or the worker's monthly salary otherwise, added to PGR1 and
    ''' treated as fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    ' Inside the nested With blocks, .SueldoMensual refers to the worker, so the
                    ' collection is spelled out on each line.
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is increased before Exento and Gravado are set, so an error in those
                    ' last two lines still leaves the amount counted.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assimilated fees take Cap1 only when the entry is captured; otherwise the existing Total is
    ''' kept unchanged and is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' There is no reset to zero, so an uncaptured entry contributes whatever Total it
                ' held before this call.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' An uncaptured entry with a stale Total would be added to PGR1 again on each run.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay: captured days priced at the daily wage, or a captured amount, or days taken
    ''' from SEPD according to gPARAMS02.PagoVigencia; the result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                With .Item("02")
                    If .Capturado Then
                        ' Captured days are added to DNOM, so this must run after p_01_Sueldo has
                        ' assigned it, and SEPD's Total is set to the same days, e.g. Cap1 = 1 at
                        ' 300 gives 300 and DNOM grows by 1.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            mCONCEPTOS.Item("SEPD").Total = .Cap1
                        ' Cap2 and then Cap3 are taken as plain amounts; neither changes DNOM or
                        ' SEPD.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' With PagoVigencia equal to "NO" the days come from SEPD's Cap1, any
                        ' other value uses SEPD's Total; the comparison is case sensitive.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If

                        ' The chosen days are priced at the daily wage, e.g. 1 day at 300 gives
                        ' 300.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' Fully taxable, so Gravado equals Total; the concept is not added to PGR1.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences produce a negative Total from the day count in DIASF, so the deduction
    ''' lowers pay; it is not added to PGR1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02A")
                    If .Capturado Then
                        ' Captured days are written to DIASF and negated, e.g. 2 days at 250 give
                        ' a Total of -500.
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASF").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' Cap2 and Cap3 are used as entered, so a deduction captured this way
                        ' needs its own negative sign.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without capture both branches give the same result: DIASF days times the
                        ' daily wage, negated, e.g. 16 days at 200 give -3200.
                        .Cap1 = mCONCEPTOS.Item("DIASF").Total
                        If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                            .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        Else
                            .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        End If

                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness incapacity follows the same negative-days rule with DINCAP as its day
    ''' counter; captured days overwrite DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02B")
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
                        ' Uncaptured: DINCAP days times the daily wage, negated, e.g. 3 days at
                        ' 400 give -1200; a zero counter gives zero.
                        .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                        .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity follows the same rule with DIASM as its day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02C")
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
                        ' Uncaptured: DIASM days times the daily wage, negated, with Cap1 set to
                        ' the days used.
                        .Cap1 = mCONCEPTOS.Item("DIASM").Total
                        .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity follows the same rule with DIAST as its day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02D")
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
                        ' Uncaptured: DIAST days times the daily wage, negated, e.g. 4 days at 250
                        ' give -1000.
                        .Cap1 = mCONCEPTOS.Item("DIAST").Total
                        .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity leave follows the same negative-days rule with DIASO as its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02E")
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
                        ' Uncaptured: DIASO days times the daily wage, negated, with Cap1 set to
                        ' the days used.
                        .Cap1 = mCONCEPTOS.Item("DIASO").Total
                        .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave follows the same negative-days rule with DIASP as its day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02F")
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
                        ' Uncaptured: DIASP days times the daily wage, negated, e.g. 1 day at 300
                        ' gives -300.
                        .Cap1 = mCONCEPTOS.Item("DIASP").Total
                        .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals follow the same negative rule with DIASR as the counter, so each unit in DIASR
    ''' is priced as a full daily wage.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02G")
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
                        ' Uncaptured: DIASR units times the daily wage, negated.
                        .Cap1 = mCONCEPTOS.Item("DIASR").Total
                        .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension follows the same negative-days rule with DIASS as its day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02H")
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
                        ' Uncaptured: DIASS days times the daily wage, negated, e.g. 2 days at 350
                        ' give -700.
                        .Cap1 = mCONCEPTOS.Item("DIASS").Total
                        .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid leave uses DIASC as its day counter; captured days give a negative Total, while days
    ''' taken from the counter give a positive one.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02I")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASC").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Uncaptured: DIASC days times the daily wage with no negation, e.g. 2
                        ' days at 300 give +600.
                        .Cap1 = mCONCEPTOS.Item("DIASC").Total
                        .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave: a captured Cap1 is taken as an amount, otherwise the days in DPXP are
    ''' priced at the daily wage as a positive Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02P")
                    If .Capturado Then
                        ' Cap1 is copied straight to Total here without the daily wage; Cap2 and
                        ' Cap3 are not read.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Uncaptured: DPXP days times the daily wage, e.g. 5 days at 300 give
                        ' 1500.
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest taken as vacation follows the same negative-days rule with DIASX as its day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With .Item("02J")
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
                        ' Uncaptured: DIASX days times the daily wage, negated, with Cap1 set to
                        ' the days used.
                        .Cap1 = mCONCEPTOS.Item("DIASX").Total
                        .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions take the first non-zero of Cap1, Cap2 and Cap3 whether or not the entry is
    ''' captured, and add the Total to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' Priority order, e.g. Cap1 = 0 and Cap2 = 500 gives 500; when all three are zero
                ' the existing Total is kept rather than set to zero.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The kept or chosen Total is added to PGR1 on every call.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms: from captured counts and a per-room rate, or from the first row returned by
    ''' CLS_CALCULO.CalculoCuartosExtras for the period dates, added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim row As DataRow
                        Dim ImporteCompleto As Double = 0
                        Dim Cuartos As Integer = 0
                        ' Total starts at zero, so it stays zero when no data table is returned.
                        mCONCEPTOS.Item("04").Total = 0
                        ' Captured: count times the gPARAMS02.CuartosExtras rate plus Cap2 as an
                        ' extra amount, e.g. 3 rooms at 50 plus 20 give 170.
                        If mCONCEPTOS.Item("04").Capturado Then
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else

                            ' The lookup uses the trimmed company and worker keys, the period's
                            ' start and end dates, the room rate and the upper-cased, trimmed form
                            ' key.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            ' When no table comes back, Cap1 keeps its prior value and Total stays
                            ' zero.
                            If dt IsNot Nothing Then


                                ' Only the first row is read; an empty table leaves both locals at
                                ' zero.
                                If dt.Rows.Count > 0 Then
                                    row = dt.Rows(0)
                                    ' A database null in either column becomes zero.
                                    ImporteCompleto = IIf(IsDBNull(row("COSTO_TOTAL")) = False, row("COSTO_TOTAL"), 0)
                                    Cuartos = IIf(IsDBNull(row("TOTAL_CUARTOS")) = False, row("TOTAL_CUARTOS"), 0)
                                End If
                                ' Cap1 receives the room count from the lookup, so later readers
                                ' see the calculated number of rooms.
                                mCONCEPTOS.Item("04").Cap1 = Cuartos
                                mCONCEPTOS.Item("04").Total = ImporteCompleto


                            End If
                        End If
                        ' The Total from either path is added to PGR1 and treated as fully
                        ' taxable.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
