' Computes the amount of each pay concept for one worker and period by writing into the entries of
' the shared concept collection mCONCEPTOS, which are keyed by codes such as "01", "02A" or "04".
' Each entry's Capturado flag picks the path: a captured entry uses its own Cap1, Cap2 or Cap3
' values, while an uncaptured one reads a day count from a companion entry, or a figure from the
' worker, the global gPARAMS02 or a database query. Day counts become money by multiplying by the
' worker's SueldoDiario, and most absence-type concepts negate that product. Every method sets
' Exento to 0, so Gravado equals Total, and the methods for 01, 01A, 01B, 03 and 04 add their
' Total into the running "PGR1" entry, so call order and repeated calls change what the collection
' holds. Results live only in the collection, since no method sets its Object return value, and
' any exception is shown in a message box rather than passed on.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_GENERAL
Imports LORVAVEX.ESPIRIT.DATOS.ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Fills concept "01" from days times SueldoDiario, or from a direct amount, and also writes
    ''' the day count into "DNOM". Only the innermost With applies to leading dots, so every .Item
    ''' here resolves on mCONCEPTOS and worker members are reached through the explicit mTRABAJADOR
    ''' variable. The modo argument only matters on the uncaptured path where DVIG is not captured.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With Me
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' Captured path: Cap1 is read as a number of days and takes priority.
                            ' Cap2 is used only when Cap1 is zero, and when both are zero the
                            ' total is 0.
                            If .Item("01").Capturado = True Then
                                If .Item("01").Cap1 <> 0 Then
                                    ' "DNOM" is assigned here, not added to. p_02_SeptimoDia later
                                    ' adds its days with +=, so DNOM holds both counts only if
                                    ' this method runs first. Example: Cap1 = 7 and SueldoDiario =
                                    ' 300 give DNOM = 7 and Total = 2100.
                                    .Item("DNOM").Total = .Item("01").Cap1
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                ' Cap2 is taken as a ready amount and is not multiplied by
                                ' SueldoDiario.
                                ElseIf .Item("01").Cap2 <> 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                Else
                                    .Item("01").Total = 0
                                End If
                            Else
                                ' When "DVIG" was captured, its Total is the day count, so Cap1 is
                                ' overwritten with it before the product is formed.
                                If .Item("DVIG").Capturado Then
                                    .Item("01").Cap1 = .Item("DVIG").Total
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                Else
                                    ' Cap1 still comes from DVIG, but the worker's basic kardex is
                                    ' loaded first because the next check relies on the worker
                                    ' object's data.
                                    .Item("01").Cap1 = .Item("DVIG").Total
                                    mTRABAJADOR.LoadKardexBasico()

                                    ' The operator is And, not AndAlso, so
                                    ' GetValidaSueldosVigenciaMovimiento runs even when modo is
                                    ' not "N". Its result only chooses the branch when modo is
                                    ' "N".
                                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                        mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                        ' On this branch the total is vig_sueldo_diario exactly as
                                        ' the preceding call left it on the worker. It is not
                                        ' multiplied by Cap1, so the DVIG day count copied above
                                        ' does not affect the amount here.
                                        .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                    Else
                                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                    End If
                                End If

                            End If
                            ' Exento is always zero for this concept, so Gravado ends up equal to
                            ' Total on every path.
                            .Item("01").Exento = 0
                            .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                            ' PGR1 is accumulated with +=, so calling this method twice for the
                            ' same collection counts the 01 amount twice.
                            .Item("PGR1").Total += .Item("01").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is only displayed. Any fields already written before the failure keep
            ' their new values, and the caller carries on with the function's default Nothing
            ' result.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "01A". A captured entry uses Cap1 directly as the amount, and an uncaptured
    ''' one uses the worker's SueldoMensual. No day count is involved.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("01A").Capturado = True Then
                            ' Cap1 is an amount here, not days. A zero Cap1 on a captured entry
                            ' gives a zero total, with no fallback to Cap2 or Cap3.
                            .Item("01A").Total = .Item("01A").Cap1
                        Else
                            ' The monthly figure is copied as is, whatever the period's length.
                            .Item("01A").Total = mTRABAJADOR.SueldoMensual
                        End If
                        .Item("PGR1").Total += .Item("01A").Total
                        .Item("01A").Exento = 0
                        .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "01B" only from a captured Cap1. There is no computed path.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS
                    If .Item("01B").Capturado = True Then
                        .Item("01B").Total = .Item("01B").Cap1
                    End If
                    ' When the entry is not captured, Total is not touched, so whatever value it
                    ' held on entry is still added to PGR1 and used for Gravado.
                    .Item("PGR1").Total += .Item("01B").Total
                    .Item("01B").Exento = 0
                    .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02" as days times SueldoDiario. A captured Cap1 also updates the "DNOM" and
    ''' "SEPD" counters. Uncaptured, the day count is read back from SEPD, and
    ''' gPARAMS02.PagoVigencia chooses which SEPD field holds it.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' DNOM is increased, not replaced, so it keeps the 01 days set earlier
                            ' by p_01_Sueldo. SEPD.Total is replaced with this day count.
                            mCONCEPTOS("DNOM").Total += .Cap1
                            mCONCEPTOS("SEPD").Total = .Cap1
                        ' Cap2 and Cap3 are ready amounts, tried in that order only when Cap1 is
                        ' zero. They leave DNOM and SEPD unchanged.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' The exact string "NO" selects SEPD.Cap1. Any other value, including a
                        ' different case, selects SEPD.Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS("SEPD").Total
                        End If
                        ' Example: a SEPD day count of 1 and SueldoDiario = 300 give Total = 300.
                        ' The copied day count is also stored in this entry's Cap1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' These lines name "02" explicitly, but they act on the same entry as the
                    ' surrounding With block.
                    mCONCEPTOS("02").Exento = 0
                    mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02A" as a negative amount: days times SueldoDiario times -1. The companion
    ''' entry "DIASF" links the two paths. A captured Cap1 is written into DIASF, and an uncaptured
    ''' entry reads its day count back from it. The methods p_02B through p_02J below follow the
    ''' same pattern with their own companion entries.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            ' Example: Cap1 = 2 and SueldoDiario = 300 set DIASF to 2 and Total to
                            ' -600.
                            mCONCEPTOS("DIASF").Total = .Cap1
                            .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                        ElseIf .Cap2 <> 0 Then
                            ' Captured Cap2 or Cap3 amounts are stored without negating them.
                            ' Their sign is therefore whatever was entered, unlike the Cap1 path.
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then

                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' DIASF.Total is copied into Cap1, so the entry shows the day count that
                        ' was used for the amount.
                        .Cap1 = mCONCEPTOS("DIASF").Total
                        ' Both branches compute the same negative product, so any DIASF total,
                        ' whether above or below 15, gives days times SueldoDiario times -1.
                        If mCONCEPTOS("DIASF").Total >= 15 Then
                            .Total = (mCONCEPTOS("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                        Else
                            .Total = (mCONCEPTOS("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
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
    ''' Fills concept "02B" as negative days times SueldoDiario, with "DINCAP" as the companion day
    ''' counter. Captured Cap1 is written into DINCAP, and the uncaptured path reads it back. Cap2
    ''' and Cap3 are signed amounts used as entered.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02B")
                    If .Capturado = True Then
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
                        ' Example: DINCAP.Total = 3 and SueldoDiario = 250 give Cap1 = 3 and Total
                        ' = -750.
                        .Cap1 = mCONCEPTOS("DINCAP").Total
                        .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Fills concept "02C" the same way through the "DIASM" counter. A captured Cap1 both sets
    ''' DIASM and gives -Cap1 times SueldoDiario, while Cap2 or Cap3 are stored as entered.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02C")
                    If .Capturado = True Then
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
                        ' Uncaptured, the DIASM day count is copied into Cap1 and negated into the
                        ' total. A zero count gives a zero total.
                        .Cap1 = mCONCEPTOS("DIASM").Total
                        .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Fills concept "02D" as negative days times SueldoDiario. The "DIAST" entry carries the day
    ''' count between the captured and uncaptured paths.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02D")
                    If .Capturado = True Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02E" as negative days times SueldoDiario. The "DIASO" entry carries the day
    ''' count, which is written on a captured Cap1 and read back when the entry is not captured.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02E")
                    If .Capturado = True Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02F" as negative days times SueldoDiario through the "DIASP" counter. The
    ''' extra parentheses do not change the result, because multiplication by -1 gives the same
    ''' value either way.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02F")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASP").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DIASP").Total
                        .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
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
    ''' Fills concept "02G" as negative days times SueldoDiario through the "DIASR" counter. A
    ''' captured Cap1 is still treated as whole days of SueldoDiario, not as a smaller unit.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02G")
                    If .Capturado = True Then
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
                        .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Fills concept "02H" as negative days times SueldoDiario through the "DIASS" counter. Cap2
    ''' and Cap3 remain signed amounts used as entered.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02H")
                    If .Capturado = True Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "02I" from days times SueldoDiario through the "DIASC" counter. Unlike 02A
    ''' through 02H and 02J, the result is not negated.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02I")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            ' The captured days go to "DIASC" and give a positive amount, as on
                            ' the uncaptured path.
                            mCONCEPTOS("DIASC").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Example: DIASC.Total = 2 and SueldoDiario = 300 give Cap1 = 2 and Total
                        ' = +600.
                        .Cap1 = mCONCEPTOS("DIASC").Total
                        .Total = (mCONCEPTOS("DIASC").Total) * mTRABAJADOR.SueldoDiario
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
    ''' Fills concept "02P" with a positive amount. A captured entry takes Cap1 as the amount
    ''' itself, with no Cap2 or Cap3 fallback. An uncaptured one uses the "DPXP" day count times
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02P")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            ' Cap1 is used directly as money here, so a captured 5 means 5, not 5
                            ' days. The DPXP counter is not written on this path.
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Example: DPXP.Total = 5 and SueldoDiario = 300 give Cap1 = 5 and Total =
                        ' 1500.
                        .Cap1 = mCONCEPTOS("DPXP").Total
                        .Total = (mCONCEPTOS("DPXP").Total) * mTRABAJADOR.SueldoDiario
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
    ''' Fills concept "02J" as negative days times SueldoDiario through the "DIASX" counter. It
    ''' follows the same captured and uncaptured rules as 02A.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS("02J")
                    If .Capturado = True Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "03" from the first non-zero of Cap1, Cap2 and Cap3, whatever the Capturado
    ''' flag, and then adds it to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With Me
                With mCONCEPTOS
                    ' Example: Cap1 = 0, Cap2 = 500 and Cap3 = 900 give Total = 500. When all
                    ' three are zero, Total is not reset, so any value it held on entry is still
                    ' added to PGR1.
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim CuartosExtra As New DataTable
        Try
            With Me
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim row As DataRow
                            Dim CUARTOS_EXT As Double = 0
                            Dim CuartosExtras As Integer = 0

                            ' Total is cleared first, so a missing query result or an empty
                            ' captured entry cannot carry a previous amount into PGR1.
                            .Item("04").Total = 0


                            ' Captured path: Cap1 is a count priced at gPARAMS02.CuartosExtras per
                            ' unit, and Cap2 is an extra amount added on top. Example: Cap1 = 3, a
                            ' price of 50 and Cap2 = 20 give Total = 170.
                            If .Item("04").Capturado = True Then ' PARA TRABAJADOR CON SUELDO FIJO

                                .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                                .Item("04").Total += .Item("04").Cap2
                            Else


                                ' Uncaptured path: the count and cost come from
                                ' CalculoCuartosExtras for this company, worker and period date
                                ' range. The same per-unit price and the upper-cased, trimmed form
                                ' key are passed to it, and it returns a DataTable that replaces
                                ' the empty one created above.
                                CuartosExtra = CALCULO.CLS_CALCULO.CalculoCuartosExtras(
                                              mTRABAJADOR.ClaveCompania.Trim,
                                              mTRABAJADOR.Clave.Trim,
                                              mPERIODO.FechaInicial,
                                              mPERIODO.FechaFinal,
                                              gPARAMS02.CuartosExtras,
                                              gPARAMS02.ClaveFormulario.ToUpper.Trim)


                                ' A Nothing result leaves Cap1 as it was and Total at 0. An empty
                                ' table sets both Cap1 and Total to 0. Only the first row is read
                                ' when there are several.
                                If CuartosExtra IsNot Nothing Then

                                    If (CuartosExtra.Rows.Count > 0) Then
                                        row = CuartosExtra.Rows(0)
                                        ' IIf evaluates both of its arguments and returns Object.
                                        ' A DBNull COSTO_TOTAL becomes 0, and any other value is
                                        ' converted to Double.
                                        CUARTOS_EXT = IIf(IsDBNull(row("COSTO_TOTAL")) = False, row("COSTO_TOTAL"), 0)
                                        ' TOTAL_CUARTOS is converted to Integer, so a fractional
                                        ' count is rounded on assignment, and DBNull becomes 0.
                                        CuartosExtras = IIf(IsDBNull(row("TOTAL_CUARTOS")) = False, row("TOTAL_CUARTOS"), 0)
                                    End If
                                    .Item("04").Cap1 = CuartosExtras
                                    .Item("04").Total = CUARTOS_EXT
                                End If

                            End If
                            ' PGR1 is increased even when Total is 0. As in the other methods, a
                            ' second call adds the 04 amount again.
                            .Item("PGR1").Total += .Item("04").Total
                            .Item("04").Exento = 0
                            .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
