' Computes perception and absence concepts for one worker in one payroll period by writing Total,
' Exento and Gravado onto entries of a shared concept collection keyed by code. Most methods
' follow one pattern. When a concept is marked Capturado, the first nonzero of Cap1, Cap2 and Cap3
' decides the result: Cap1 is usually a day count multiplied by SueldoDiario, and Cap2 or Cap3 is
' taken as a ready amount. Otherwise the day count is read from a counter concept such as DVIG,
' SEPD or DIASF, which must already be filled before the method runs. Sueldo, Honorarios,
' HonorariosAsimilables and Comisiones add their Total to the PGR1 accumulator, so the caller must
' reset PGR1 once per worker and call each of them only once. Any exception is shown in a message
' box and swallowed, which can leave concepts half updated.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.ROUTINES
Imports LORVAVEX.ESPIRIT.VARIABLES
Imports LORVAVEX.DATA
Imports LORVAVEX.DATA.FUNCTIONS_SQL



Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

    Private OPERACION As String


#Region "Percepciones"
    ''' <summary>
    ''' Computes concept 01 from captured days, a captured amount, or the DVIG days of the period.
    ''' When the salary changed during the period, it splits those days between the new and the
    ''' previous daily salary. If Cap1 holds captured days, it also writes them into DNOM as an
    ''' assignment, so this must run before p_02_SeptimoDia, which adds to DNOM.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            ' Captured days take priority over a captured amount. For example,
                            ' with SueldoDiario 300 and Cap1 15, Total is 4500 and DNOM becomes
                            ' 15. If both Cap1 and Cap2 are zero, Total is forced to 0.
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' With either setting of PagoVigencia, Cap1 receives the period's DVIG
                            ' day count, and that count is the base for the non-movement formula
                            ' below.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            Else
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            End If
                            ' FechaInicial and FechaFinal resolve against the innermost With
                            ' block, which is mPERIODO, so the movement check covers exactly the
                            ' period dates.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) Then
                                Dim diasExtra As Integer = 0
                                ' One day is taken from the new-salary portion and moved to the
                                ' old-salary portion only on a 16-day period whose category starts
                                ' with Q, at month end, for a worker with CategoriaFactor C and
                                ' PagoConfianza enabled. The And operators do not short-circuit,
                                ' so every operand is evaluated.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                    diasExtra = 1
                                End If
                                Dim Nvo_Sueldo As Double
                                Dim Sueldo_Anterior As Double
                                ' New-salary days are DiasMovimiento minus diasExtra, and the old
                                ' salary covers the rest of DVIG. For example, with DVIG 15,
                                ' DiasMovimiento 5, SueldoDiario 320 and SalarioAnterior 300, the
                                ' total is 320*5 + 300*10 = 4600. With diasExtra 1, DVIG 16 and
                                ' DiasMovimiento 6, the split is 5 new-salary days and 11
                                ' old-salary days.
                                Nvo_Sueldo = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - diasExtra)
                                Sueldo_Anterior = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - diasExtra))
                                mCONCEPTOS.Item("01").Total = Nvo_Sueldo + Sueldo_Anterior

                            Else
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If
                        End If
                        ' The whole amount of 01 is treated as taxable, so Gravado always equals
                        ' Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        ' PGR1 is a running sum, so calling this method twice for the same worker
                        ' counts the salary twice.
                        With mCONCEPTOS.Item("PGR1")
                            .Total = .Total + mCONCEPTOS.Item("01").Total
                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' The error is only displayed. Values already assigned before the failure, such as
            ' DNOM or Cap1, stay as they are.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01A takes the captured Cap1 amount, or else the worker's full SueldoMensual, without
    ''' proration by days. It is then added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    With mCONCEPTOS.Item("PGR1")
                        .Total = .Total + mCONCEPTOS.Item("01A").Total
                    End With
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01B is recalculated only when captured. Otherwise its Total keeps whatever value it
    ''' held on entry, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then .Item("01B").Total = .Item("01B").Cap1
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("01B").Total
                End With
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes seventh-day pay for concept 02. Captured Cap1 days are priced at SueldoDiario,
    ''' added to DNOM and written into SEPD.Total. Unlike concept 01, this amount is not added to
    ''' PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented rather than assigned, so its final value depends on
                        ' p_01_Sueldo having run first. For example, 15 salary days plus 2 seventh
                        ' days gives DNOM 17.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The seventh-day count comes from SEPD: its Cap1 when PagoVigencia is "NO",
                    ' otherwise its Total. For example, with SEPD 2 and SueldoDiario 300, Total is
                    ' 600.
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
        Catch ex As System.Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absences produce a negative Total. Captured Cap1 days are stored in DIASF and
    ''' priced at minus SueldoDiario. For example, 2 days at 300 gives -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("02A")
                    If .Capturado Then
                        'aqui evaluamos si esta capturado el dato
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASF").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ' Cap2 and Cap3 are stored as entered, without the sign flip applied to
                        ' Cap1, so whoever captures them decides the sign.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without capture, the day count comes from DIASF. Both branches of the
                        ' 15-day comparison give days times SueldoDiario, negated.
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
        Catch ex As System.Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' General-illness incapacity uses the same negative day pattern, with DINCAP as its day
    ''' counter. For example, 3 days at SueldoDiario 250 gives -750.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity uses the same negative day pattern, with DIASM as its day counter. Cap2
    ''' and Cap3 amounts are taken unsigned, as entered.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk incapacity uses the same negative day pattern, with DIAST as its day counter.
    ''' Without capture, DIAST must already hold the days for the period.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E uses the same negative day pattern, with DIASO as its day counter. Captured Cap1
    ''' days overwrite DIASO.Total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid leave uses the same negative day pattern, with DIASP as its day counter. Without
    ''' capture, Cap1 is refreshed from DIASP so it reflects the days used.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lateness combines three captured parts instead of taking the first nonzero one. Cap1 is days
    ''' at SueldoDiario, Cap2 is hours at SueldoDiario/8, and Cap3 is minutes at SueldoDiario/480,
    ''' all negated and summed.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
                    mCONCEPTOS.Item("DIASR").Total = 0
                    Dim Total1 As Double = 0
                    Dim Total2 As Double = 0
                    Dim Total3 As Double = 0
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        Total1 = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Cap2 <> 0 Then

                        Total2 = .Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                    End If
                    If .Cap3 <> 0 Then
                        Total3 = .Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60) * -1
                    End If

                    ' For example, with SueldoDiario 240, Cap1 1, Cap2 2 and Cap3 30, the parts
                    ' are -240, -60 and -15, so Total is -315.
                    .Total = Total1 + Total2 + Total3
                Else
                    ' Without capture, only whole days from DIASR are charged; hours and minutes
                    ' play no part.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension days use the same negative day pattern, with DIASS as their day counter. For
    ''' example, 1 day at 300 gives -300.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid leave keeps a positive sign, unlike the other absence concepts. Its days come from
    ''' DIASC or captured Cap1, priced at SueldoDiario.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is taken directly as an amount, not as days. Otherwise the DPXP day
    ''' count is priced at SueldoDiario. For example, 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as 02P, with DMAT as the day counter. Captured Cap1 is taken as an amount.
    ''' </summary>
    Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02Q")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DMAT").Total
                    .Total = mCONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as 02P, with DDEF as the day counter. Captured Cap1 is taken as an amount.
    ''' </summary>
    Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02S")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DDEF").Total
                    .Total = mCONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 counts hours, charged at SueldoDiario/8 and negated. For example, 3 hours at
    ''' SueldoDiario 320 gives -120. Without capture, Total is left unchanged.
    ''' </summary>
    Public Function p_02T_Permiso_Por_Horas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("02T").Capturado Then
                        ' SueldoDiario here resolves against the innermost With block, which is
                        ' mTRABAJADOR.
                        mCONCEPTOS.Item("02T").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("02T").Cap1) * -1
                    End If
                    mCONCEPTOS.Item("02T").Exento = 0
                    mCONCEPTOS.Item("02T").Gravado = mCONCEPTOS.Item("02T").Total - mCONCEPTOS.Item("02T").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation rest uses the same negative day pattern, with DIASX as its day counter. Cap2 and
    ''' Cap3 amounts are taken unsigned.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    'aqui evaluamos si esta capturado el dato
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
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions ignore Capturado and take the first nonzero of Cap1, Cap2 and Cap3 as the
    ''' amount. For example, Cap1 0 and Cap2 1500 gives 1500. If all three are zero, Total keeps its
    ''' value on entry, and that value is still added to PGR1.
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
                ' Adding to PGR1 here makes commissions part of the same running sum as salary and
                ' fees, so this method must also run only once per worker.
                With mCONCEPTOS.Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("03").Total
                End With
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function
#End Region

End Class
