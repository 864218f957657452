' Computes payroll concept amounts for one worker in one period by writing Total, Cap1, Exento and
' Gravado into the shared concept collection, where each concept is looked up by its code. Most
' methods choose between captured values (Cap1 as a day count multiplied by the worker's daily
' wage, otherwise Cap2 or Cap3 as a fixed amount) and an uncaptured path that reads a day count
' from another concept's Total. Absence-type concepts are made negative, and every method sets
' Exento to 0 so that Gravado equals Total. Salary, fees, commissions and extra rooms are added
' into PGR1 with +=, and DNOM is assigned in p_01_Sueldo but added to in p_02_SeptimoDia, so the
' order and number of calls on one collection change the accumulated results. Errors are shown in
' a message box and swallowed, so values written before a failure stay in the collection.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Excel = Microsoft.Office.Interop.Excel
Imports MinetraLogic
Imports Microsoft.VisualBasic


#End Region

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO
    Dim OPERACION As String



#Region "Concepto 01 Sueldo"

    ''' <summary>
    ''' Salary concept 01. When captured, Cap1 is a day count (for example 15 days at a daily wage
    ''' of 300 gives 4500) and also becomes DNOM's Total; otherwise Cap2 is taken as a fixed amount.
    ''' When not captured, the day count comes from DVIG's Total, and the amount is either wage
    ''' times days or, in mode "N" with valid salary periods, the value the worker object computes
    ''' for the period's salary movements. The function has no return statement, so it returns
    ''' Nothing and its result lives only in the collection.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            ' Cap1 takes precedence, so Cap2 is ignored whenever Cap1 is nonzero.
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here rather than added to, while
                                ' p_02_SeptimoDia adds its days to DNOM, so this method has to run
                                ' first for DNOM to hold both counts.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                ' The fixed amount is used as entered and DNOM is not touched, so
                                ' DNOM keeps whatever value it already had.
                                .Item("01").Total = .Item("01").Cap2 'Asignamos el valor de conta
                            Else
                                .Item("01").Total = 0
                            End If

                        Else
                            ' Whether DVIG is captured or not, Cap1 ends up as DVIG's Total; the
                            ' two branches differ only in how the Total is then obtained.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                                ' The kardex is loaded only on this path, ahead of the validity
                                ' check and the movement calculation below.
                                mTRABAJADOR.LoadKardexBasico()
                                ' And, unlike AndAlso, evaluates both operands, so the validity
                                ' check runs even when modo is not "N".
                                If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And (modo = "N")) Then

                                    ' The worker is passed to its own method, and the result is
                                    ' read back from vig_sueldo_diario, which is used directly as
                                    ' Total without being multiplied by Cap1.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                                Else


                                    ' Cap1 here is DVIG's Total from the assignment above, so with
                                    ' 14 days at 300 the Total is 4200.
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1 'Modificado para la formula TimeWork , originalmente estaba directo el concepto total
                                End If

                            End If
                        End If
                        ' Exento is always 0, so Gravado equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' Running this method twice on the same collection adds the salary to PGR1
                        ' twice.
                        .Item("PGR1").Total += .Item("01").Total

                    End With

                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, and any Cap1, Total or DNOM already
            ' written stays in place.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fees concept 01A. A captured Cap1 is taken as the amount itself, not as days; otherwise the
    ''' worker's monthly salary is used. The amount is added to PGR1 before Exento and Gravado are
    ''' set, which does not matter because PGR1 only reads Total.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' <summary>
    ''' Concept 01B only takes Cap1 when captured. Otherwise Total keeps whatever value it already
    ''' had, and unlike 01 and 01A it is never added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day concept 02. A captured Cap1 counts days, is added to DNOM and replaces SEPD's
    ''' Total, so with 1 day at 300 the Total is 300; captured Cap2 and then Cap3 are fixed amounts.
    ''' When not captured, the days come from SEPD according to gPARAMS02.PagoVigencia. The amount
    ''' is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The With block targets the item object, so the later lines that write through
            ' mCONCEPTOS.Item("02") change the same concept.
            With mCONCEPTOS.Item("02")


                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' This is +=, so DNOM adds the seventh days on top of the days p_01_Sueldo
                        ' assigned.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
                    End If
                Else

                    ' Only the exact text "NO" selects SEPD's Cap1; any other value, including an
                    ' empty one, selects SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario


                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unexcused absences, concept 02A. A captured Cap1 is a day count that is copied into DIASF
    ''' and turned into a negative amount; when not captured, the days are read from DIASF's Total.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the amount a deduction, so 2 days at 300 give
                        ' -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are used with whatever sign was captured; unlike the Cap1
                        ' path, they are not negated.
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path relies on DIASF's Total having been filled before this
                    ' method runs; if it is 0, the Total is 0.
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
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sickness disability, concept 02B. This follows the 02A pattern, with DINCAP as the day
    ''' counter and a negative daily-wage amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Maternity disability, concept 02C. This follows the 02A pattern, using DIASM's Total as the
    ''' day count and producing a negative amount.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Work-risk disability, concept 02D. This follows the 02A pattern, with DIAST as the counter
    ''' and a negative amount.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Concept 02E follows the 02A pattern, with DIASO as the counter, so 3 days at 300 give -900.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Unpaid leave, concept 02F. This follows the 02A pattern, with DIASP as the counter and a
    ''' negative amount.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Late arrivals, concept 02G. This follows the 02A pattern: the DIASR count times the daily
    ''' wage, negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Suspension, concept 02H. This follows the 02A pattern, with DIASS as the counter and a
    ''' negative amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Paid leave, concept 02I. Unlike the other 02 concepts, the amount stays positive: the DIASC
    ''' days times the daily wage, so 2 days at 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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
    ''' Paternity leave, concept 02P. A captured Cap1 is taken as the amount itself, while Cap2 and
    ''' Cap3 are ignored. When not captured, DPXP's Total gives positive days times the daily wage.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'Asignamos el valor de conta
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
    ''' Concept 02J follows the 02A pattern, with DIASX as the counter and a negative amount.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'Asignamos el valor de conta
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'Asignamos el valor de conta
                    Else
                        .Total = 0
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


#End Region
#Region "Concepto 03 Comisiones"
    ''' <summary>
    ''' Commissions, concept 03. Capturado is not checked: the first nonzero of Cap1, Cap2 and Cap3
    ''' becomes the Total. If all three are 0, Total keeps its previous value, which is still added
    ''' to PGR1.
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
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Concepto 4 Cuarto Extra"

    ''' <summary>
    ''' Extra rooms, concept 04. A captured Cap1 is a room count priced at gPARAMS02.CuartosExtras
    ''' plus Cap2 as an extra amount, so 3 rooms at 150 plus 50 give 500. When not captured, both
    ''' the cost and the room count come from the first row returned by
    ''' CLS_CALCULO.CalculoCuartosExtras for this company, worker, period dates, rate and form key.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtTemp As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim row As DataRow
                        Dim TOTAL_CV As Double = 0.0
                        Dim TOTAL_CUARTOS_CV As Integer = 0

                        ' The reset means that a Nothing table from the query leaves the Total at
                        ' 0 rather than a value from an earlier run, although Cap1 is then left
                        ' unchanged.
                        .Item("04").Total = 0

                        If .Item("04").Capturado Then

                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else

                            dtTemp = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If (Not (dtTemp Is Nothing)) Then
                                If (dtTemp.Rows.Count > 0) Then
                                    row = dtTemp.Rows(0)
                                    ' DBNull columns fall back to 0; CInt rounds a fractional room
                                    ' count to the nearest integer.
                                    TOTAL_CV = CDbl(IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0))
                                    TOTAL_CUARTOS_CV = CInt(IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0))
                                End If
                                ' This also runs when the table has no rows, writing 0 to both
                                ' Cap1 and Total.
                                .Item("04").Cap1 = TOTAL_CUARTOS_CV
                                .Item("04").Total = TOTAL_CV
                            End If
                        End If
                        ' PGR1 receives the concept's Total on every path, including 0.
                        .Item("PGR1").Total += .Item("04").Total

                        'Si lleva exento el concepto
                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is swallowed after the message, and the Total may already have been reset
            ' to 0.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
