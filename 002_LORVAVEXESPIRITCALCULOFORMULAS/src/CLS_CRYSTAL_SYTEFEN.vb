' Computes payroll concept amounts for one worker and one period, reading and writing entries of
' the shared concept collection by code, such as "01", "02A" or "DNOM". Most methods follow one
' pattern: when a concept is captured, a nonzero Cap1 count is priced, usually at the worker's
' daily salary, and otherwise a nonzero Cap2 is taken as the amount. When it is not captured, the
' count comes from a companion counter entry, from dates or from a data query. Each method ends by
' setting Exento and Gravado, with Gravado = Total − Exento. Results are written only into the
' collection, and errors are shown in a message box instead of being raised.
Imports System.Data.SqlClient
Imports Cn = LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_SYTEFEN : Implements I_FORMULARIO
    ''' <summary>
    ''' Inside p_05_DiasPendientes this field is hidden by that method's own Operacion parameter,
    ''' because Visual Basic names are case-insensitive.
    ''' </summary>
    Private OPERACION as String

#Region " AGUINALDOS "

#Region " SUELDOS "
    ''' <summary>
    ''' Sets concept "01" from captured days or a captured amount. Otherwise it uses the DVIG day
    ''' count, or a salary amount taken from the worker's validity movements. For example, a
    ''' captured Cap1 of 7 with SueldoDiario 300 gives Total 2100 and DNOM 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) 'Implements I_FORMULARIO.p_01_Sueldo

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured entry wins over every computed path. If both Cap1 and Cap2
                        ' are zero, Total becomes 0 even though the concept was captured.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If (mCONCEPTOS.Item("01").Cap1) <> 0 Then
                                ' DNOM is assigned here, not added to. p_02_SeptimoDia adds its
                                ' days onto DNOM, so running this method after it would discard
                                ' that addition.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf (mCONCEPTOS.Item("01").Cap2) <> 0 Then
                                ' Cap2 is taken as a finished amount and is not multiplied by the
                                ' daily salary.
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            Dim dblDias As Double = 0.0
                            Dim dnomBase As Integer = 0

                            ' When DVIG was captured, its Total is used as the day count and
                            ' priced at SueldoDiario, and the validity-movement check is skipped.
                            If mCONCEPTOS.Item("DVIG").Capturado Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                ' Both branches copy DVIG.Total into Cap1, so Cap1 shows the DVIG
                                ' day count even when the validity path below sets Total.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                ' Runs on every non-captured path where DVIG is also not captured,
                                ' before either validity call.
                                mTRABAJADOR.LoadKardexBasico()
                                ' And does not short-circuit, so the validation call runs even
                                ' when modo is not "N". Only the combination of a true result and
                                ' modo "N" picks the validity path.
                                If _
                                    mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, _
                                                                        mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' vig_sueldo_diario becomes Total as it stands, with no
                                    ' multiplication by Cap1. The preceding call is the step that
                                    ' fills it from the worker and the payroll type.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If
                            End If

                        End If
                        ' Nothing of this concept is exempt, so Gravado equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = (mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento)
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed. Entries already written above keep their new
            ' values and the caller continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " SEPTIMOS DIAS "
    ''' <summary>
    ''' Sets concept "02" from captured days priced at the daily salary, or from the SEPD counter
    ''' when not captured.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are added to DNOM, which relies on p_01_Sueldo having
                        ' set DNOM first. SEPD.Total is overwritten with the same days.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' The PagoVigencia parameter chooses the source of the day count. "NO" reads
                    ' SEPD.Cap1, and any other value reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' For example, 1 day with SueldoDiario 300 gives Total 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = (mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
#End Region


#Region " FALTA INJUSTIFICADA "
    ''' <summary>
    ''' Deduction for concept "02A": Total is kept zero or negative. The day count is stored in, or
    ''' read from, the DIASF counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02A_FaltaInjust

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        ' Writing the counter keeps DIASF equal to the captured days, so later
                        ' readers of DIASF see the same count.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' For example, Cap1 2 with SueldoDiario 300 gives Total −600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Normalises the sign of a captured amount. A Cap2 of 450 becomes −450, while
                    ' a Cap2 already entered as −450 stays unchanged.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' When not captured, the DIASF count is copied into Cap1 and priced as a
                    ' negative amount, so a zero count gives Total 0.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
#End Region

#Region " INCAPACIDADES "

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02B", with DINCAP as the day
    ''' counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02C", with DIASM as the day
    ''' counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02D", with DIAST as the day
    ''' counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

#End Region

#Region " PERMISOS "
    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02E", with DIASO as the day
    ''' counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02F", with DIASP as the day
    ''' counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust for concept "02G", with DIASR as the day
    ''' counter.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction pattern of p_02A_FaltaInjust for concept "02H", with DIASS as the day counter. The
    ''' difference is a third captured field, read only when Cap1 and Cap2 are both zero.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf (.Cap2) <> 0 Then
                        ' Cap2 and then Cap3 are read as amounts. A positive amount is made
                        ' negative below, like the other deductions.
                        .Total = .Cap2
                    ElseIf (.Cap3) <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like the deduction methods but positive: concept "02I" is priced from the DIASC counter with
    ''' no sign change. For example, 3 days at 300 gives 900, and a negative Cap2 is kept negative.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Positive concept "02P", priced from the DPXP counter in the same way as
    ''' p_02I_PermisoCSueldo.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If (.Cap1) <> 0 Then
                        mCONCEPTOS("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2) <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = (.Total - .Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region " COMISIONES "
    ''' <summary>
    ''' Only a captured concept is set, with Cap1 as the amount. An uncaptured "03" keeps whatever
    ''' Total it already held, and that value is fully taxed.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones
        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = (.Item("03").Total - .Item("03").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CUARTO EXTRAS "
    ''' <summary>
    ''' Sets concept "04" from a captured unit count times the CuartosExtras rate, or from a
    ''' calculation query over the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras

        Dim mDATOS As New Data.DataTable

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mr As DataRow
                        Dim totalConcepto As Double = 0
                        Dim totalCuartos As Integer = 0
                        ' Total is reset first, so the captured path and the query path start from
                        ' 0.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado Then
                            If (mCONCEPTOS.Item("04").Cap1) <> 0 Then
                                ' Cap1 is a unit count priced at gPARAMS02.CuartosExtras. For
                                ' example, 3 units at a rate of 150 give Total 450.
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ElseIf (mCONCEPTOS.Item("04").Cap2) <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                            Else
                                mCONCEPTOS.Item("04").Total = 0
                            End If
                        Else
                            ' Passes the trimmed company and worker keys, the period start and end
                            ' dates, the rate and the upper-cased form key. Only the first
                            ' returned row is read.
                            mDATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                                      mTRABAJADOR.Clave.Trim, _
                                                                      .FechaInicial, _
                                                                      .FechaFinal, _
                                                                      gPARAMS02.CuartosExtras, _
                                                                      gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            ' A Nothing table leaves Cap1 as it was and Total at 0. An empty table
                            ' falls through with both totals at 0, which are then written.
                            If Not (mDATOS Is Nothing) Then
                                If (mDATOS.Rows.Count > 0) Then
                                    mr = mDATOS.Rows(0)
                                    ' IIf evaluates both branches before choosing. A DBNull column
                                    ' therefore yields 0, and the Object result is converted on
                                    ' assignment to the Double or Integer.
                                    totalConcepto = IIf(Not IsDBNull(mr.Item("COSTO_TOTAL")), mr.Item("COSTO_TOTAL"), 0)
                                    totalCuartos = IIf(Not IsDBNull(mr.Item("TOTAL_CUARTOS")), mr.Item("TOTAL_CUARTOS"), 0)
                                End If
                                mCONCEPTOS.Item("04").Cap1 = totalCuartos
                                mCONCEPTOS.Item("04").Total = totalConcepto
                            End If
                        End If
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = (mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento)
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region " DIAS PENDIENTES "
    ''' <summary>
    ''' Pays concept "05" for days the worker had pending from the previous period. The count goes
    ''' into DPEND and Cap1, and is priced at SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String) 'Implements I_FORMULARIO.p_05_DiasPendientes
        Try
            With mCONCEPTOS
                ' Both entries are zeroed so that any path that sets nothing leaves 0. An
                ' uncaptured run outside "N" therefore ends with Total 0.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND takes priority over a captured "05". A zero DPEND.Cap1 leaves
                ' both totals at 0.
                If .Item("DPEND").Capturado Then
                    If (.Item("DPEND").Cap1) <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If (.Item("05").Cap1) <> 0 Then
                            ' A captured "05" uses Cap1 directly as the amount, and DPEND stays 0.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Only operation "N" derives pending days from dates. Surrounding spaces
                        ' are trimmed before comparing.
                        If Operacion.Trim = "N" Then
                            ' Applies when PercPeriodoAnt is zero and the last movement is "A" or
                            ' "R". That movement date must fall within the previous period's start
                            ' and end dates, inclusive.
                            If ((mTRABAJADOR.PercPeriodoAnt = 0) And ((mTRABAJADOR.UltimoMovimiento = "A") Or (mTRABAJADOR.UltimoMovimiento = "R"))) Then
                                If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                    mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                                    ' For example, a movement on day 10 and a period starting on
                                    ' day 16 give 6 days, which at SueldoDiario 300 is 1800.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start would give a
                                    ' negative difference, so it is clamped to 0 days.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' With a blank last movement, the hire date takes the place of the
                                ' movement date, under the same previous-period window and
                                ' clamping.
                                If (mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento.Trim = "") Then
                                    If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                        mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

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
                .Item("05").Exento = 0
                .Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " REMBOLSO INFONAVIT "
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is exempt and none of it is taxed, unlike the other concepts
                ' here. An uncaptured "06" keeps its existing Total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
