' Computes payroll concept amounts for one worker and period by reading and writing entries of the
' shared mCONCEPTOS collection, keyed by concept codes. Each function has the same shape. It takes
' either the captured values (Cap1 as a day count, or Cap2/Cap3 as a direct amount) or, when
' Capturado is false, a day count stored in another entry's Total. It multiplies days by the
' worker's SueldoDiario, then sets Exento to 0 so that Gravado equals Total. The functions depend
' on each other only through collection entries: captured branches write day entries such as DNOM,
' SEPD or DIASF that non-captured branches read back, p_02_SeptimoDia reads concept 01, and some
' functions add into PGR1, so call order and repeat calls change results. Errors are shown in a
' message box rather than raised, and no function assigns a return value, so each returns Nothing.
Imports System.Data.SqlClient

Imports LORVAVEX.DATOS
Imports LORVAVEX.Nomina
Imports LORVAVEX.ESPIRIT.LIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.TABLAS
Imports System.Data.OleDb

Partial Public Class CLS_JALDETRO
    Implements ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    Dim OPERACION As String


    ''' <summary>
    ''' Fills concept 01 and, on the captured day-count path, the DNOM day entry. p_02_SeptimoDia
    ''' later adds to DNOM and may copy 01's Total, so this function must run before it in the same
    ''' calculation.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured Cap1 is a day count: for example, 6 days at SueldoDiario 300
                        ' stores 6 in DNOM and gives a Total of 1800. A captured Cap2 is used as
                        ' the amount itself, and DNOM is not touched on that path.
                        If .Item("01").Capturado = True Then
                            'Sueldo DIas Normales
                            If .Item("01").Cap1 <> 0 Then
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' Without captured values the day count comes from DNOM when
                            ' PagoVigencia equals "NO", and from DVIG for any other value. The
                            ' chosen count is kept in Cap1 so the multiplication below and later
                            ' readers see it.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If
                            ' The basic kardex is loaded before the validity check on every
                            ' non-captured run, so the check and the sueldo lookup that follows
                            ' work against freshly loaded worker data.
                            mTRABAJADOR.LoadKardexBasico()
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' When the check passes, Total is vig_sueldo_diario exactly as
                                ' filled in by the previous call. It is not multiplied by Cap1, so
                                ' any day weighting has to happen inside that method.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            End If
                        End If
                        ' Exento is forced to 0, so the whole Total is reported as Gravado. For
                        ' example, a Total of 1800 gives a Gravado of 1800.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure such as a missing concept key ends up here. Entries written before the
            ' exception keep their new values, and the caller continues without knowing anything
            ' failed.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02 and may adjust the DNOM and SEPD entries. It reads concept 01's Total, so
    ''' p_01_Sueldo has to have run first for that path to be meaningful.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mCONCEPTOS.Item("02")
                    ' Total is reset before the category test, so in a period whose Categoria does
                    ' not start with "S" the concept ends at 0, while Exento and Gravado keep
                    ' whatever they held before.
                    .Total = 0
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        If .Capturado = True Then
                            ' A captured Cap1 counts days. For example, Cap1 1 at SueldoDiario 300
                            ' gives a Total of 300, raises DNOM from 6 to 7 and sets SEPD to 1.
                            ' The addition to DNOM is lost if p_01_Sueldo runs afterwards on its
                            ' captured path, because that path overwrites DNOM.
                            If .Cap1 <> 0 Then
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DNOM").Total + .Cap1
                                mCONCEPTOS.Item("SEPD").Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' The day count is copied from SEPD's Cap1 when PagoVigencia equals
                            ' "NO" and from SEPD's Total otherwise. The amount on the non-validity
                            ' path below always uses SEPD's Total, whichever source Cap1 took.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                            Else
                                .Cap1 = mCONCEPTOS.Item("SEPD").Total
                            End If
                            mTRABAJADOR.LoadKardexBasico()
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                                ' When validity movements apply, this concept mirrors concept 01's
                                ' Total instead of multiplying a day count.
                                .Total = mCONCEPTOS.Item("01").Total
                            Else
                                .Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("SEPD").Total
                            End If

                        End If
                        mCONCEPTOS.Item("02").Exento = 0
                        mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Template for the day-based deductions (02A to 02H and 02L). A captured Cap1 is written into
    ''' the concept's own day entry (DIASF here) and turned into a negative amount. Cap2 and Cap3
    ''' are copied as entered. Uncaptured runs rebuild the amount from that day entry.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The product is negated so the concept subtracts pay. For example, 2 days
                        ' at SueldoDiario 300 gives -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Direct amounts in Cap2 or Cap3 are not sign-flipped, so an amount
                        ' captured as positive stays positive even though the day path yields a
                        ' negative Total.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is refreshed from DIASF so the stored day count matches the amount
                    ' computed on the next line. If DIASF is 0, Total becomes 0.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as its day entry.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASM as its day entry.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIAST as its day entry.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASO as its day entry.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'PERMISO SOLIDARIO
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
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASP as its day entry.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'PERMISO SIN SUELDO
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASR as its day entry. Cap1 is multiplied
    ''' by SueldoDiario exactly like a day count.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' RETARDOS
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASS as its day entry.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' SUSPENCIONES
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the day-entry pattern with DIASC, but the amount is not negated, so this concept
    ''' adds pay. For example, 2 days at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'PERMISO CON SUELDO
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' .Cap1 was just set to DIASC's Total, so this gives the same result as
                    ' multiplying DIASC directly.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Positive day-based concept on entry 02J, with DIASX as its day entry. p_02J_DESCANSO_X_VAC
    ''' writes the same entry, so whichever of the two runs last decides 02J's values.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' DESCANSO POR VACACIONES
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second calculation for concept 02J. On the captured path Cap1 becomes Total directly, as an
    ''' amount rather than days, and every call adds the result into PGR1.
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' DESCANSO X VAC
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("02J").Capturado = True Then
                        .Item("02J").Total = .Item("02J").Cap1
                    Else
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        ' Uncaptured runs use DIASX days times SueldoDiario. For example, 3 days
                        ' at 300 gives 900.
                        .Item("02J").Total = (.Item("DIASX").Total * mTRABAJADOR.SueldoDiario)
                    End If
                    ' PGR1 is accumulated rather than assigned, so it must start from a known
                    ' value before this runs, and calling this twice in one calculation adds 02J's
                    ' Total twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("02J").Total
                    .Item("02J").Exento = 0
                    .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02K is only recalculated when captured, where Cap1 is taken as the amount. When it
    ''' is not captured, whatever Total 02K already holds is still added into PGR1.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado = True Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                ' Accumulates into PGR1 on every call, just like p_02J_DESCANSO_X_VAC and
                ' p_03_Comisiones. For example, 02K at 500 and 03 at 1200 raise PGR1 by 1700 in
                ' total.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASJ as its day entry, so this concept is
    ''' also negated.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02L")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASJ").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    .Total = (mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Negative day-based concept with no day entry and no Cap3 branch. When not captured, Total is
    ''' left as it was, and only Exento and Gravado are recomputed from it.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'DIAS PAGADOS DE MAS
        Try
            With mCONCEPTOS.Item("02M")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as the amount itself, not as days, and Cap2/Cap3 are ignored.
    ''' Uncaptured runs use DPXP days times SueldoDiario, for example 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Checks no Capturado flag. The first non-zero of Cap1, Cap2 and Cap3 becomes Total. When all
    ''' three are 0, Total keeps its previous value, and that value is still added into PGR1 and
    ''' reported as Gravado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As TABLAS.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3

                End If
                ' Adds this concept into the running PGR1 entry, so p_03_Comisiones has to run
                ' once per calculation to avoid counting the same amount twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
End Class
