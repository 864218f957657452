' Computes one worker's payroll concepts for one period by reading and writing entries of a shared
' concepts collection keyed by short codes such as "01", "02A" or "DNOM". Most methods follow one
' pattern: a manually captured entry uses Cap1 as a quantity priced at the daily wage (or at the
' extra-rooms rate) and Cap2 as a direct amount, while an uncaptured entry takes its quantity from
' a companion day-count concept. Several methods write those companion day counts, and "DNOM" is
' assigned in p_01_Sueldo but incremented in p_02_SeptimoDia, so the order of calls changes the
' results. Each method ends by setting Exento and Gravado, with Gravado = Total - Exento.
' Exceptions are shown in a message box and not rethrown, so the caller keeps going with whatever
' values were already written.
Imports LORVAVEX.ESPIRIT.CLS_CALCULO

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region " DEDUCCIONES "

    ''' <summary>
    ''' Produces the base salary in concept "01". A captured Cap1 is a day count: for example, 7
    ''' days at a SueldoDiario of 300 give a Total of 2100, and "DNOM" is set to 7. An uncaptured
    ''' entry takes its days from "DVIG". The amount then comes either from the worker's
    ''' validity-period salary calculation or from days × SueldoDiario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
        'DESC: REALIZA EL CALCULO DEL SUELDO

        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    ' Captured values are checked in priority order: Cap1 as days, then Cap2 as a
                    ' fixed amount, and a Total of 0 when both are zero.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' "DNOM" is assigned here, not added to. If p_02_SeptimoDia has
                            ' already added its days, running this later overwrites them.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    Else
                        ' In either PagoVigencia setting, the day count is copied from
                        ' "DVIG".Total into Cap1. Cap1 is used again on the fallback line below.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        'Obtiene los sueldos del trabajador en vigencia
                        mTRABAJADOR.LoadKardexBasico( )

                        ' LoadKardexBasico runs first so the validation can see the worker's
                        ' salary history. VB's And does not short-circuit, so the validation call
                        ' runs even when modo is not "N".
                        If ( _
                            mTRABAJADOR.GetValidaSueldosVigenciaMovimiento( _
                                mTRABAJADOR.ClaveCompania.Trim(), _
                                mPERIODO.TipoNomina.ToString( ).Trim( ) _
                              ) _
                          ) And (modo = "N") Then

                            ' This call is expected to fill vig_sueldo_diario, which is read next
                            ' as the whole Total. In this path Cap1 does not enter the amount.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario( _
                                mTRABAJADOR, _
                                mPERIODO.TipoNomina.ToString( ).Trim( ) _
                              )
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            ' Fallback for any other mode or a failed validation: for example, 15
                            ' days from "DVIG" × 300 = 4500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' No part of the salary is exempt, so the full Total becomes Gravado.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                End With

            End With

        Catch ex As Exception
            ' The error is only displayed. Concept "01" may be left partly updated, and the caller
            ' is not told.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the seventh (rest) day in concept "02". Captured days are priced at SueldoDiario, added
    ''' to "DNOM" and stored in "SEPD". Uncaptured days are read back from "SEPD".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia
        'DESC: CALCULA EL 7mo. DIA
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 1 and SueldoDiario = 300 give a Total of 300. "DNOM"
                        ' then rises by 1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        'Agrega los dias normales
                        mCONCEPTOS.Item("DNOM").Total += .Cap1

                        ' "SEPD".Total is overwritten with the captured days, replacing any count
                        ' it held.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1

                    ' Cap2 is taken as a ready amount, and neither "DNOM" nor "SEPD" is touched.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else

                    ' With PagoVigencia "NO" the days come from "SEPD".Cap1; otherwise they come
                    ' from "SEPD".Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: 1 day from "SEPD" × 300 = 300.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)

                End If

                ' These lines address the same "02" entry as the With block, by its full path.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns unjustified absences into a negative amount in "02A". Captured Cap1 days are stored in
    ''' "DIASF" and priced at SueldoDiario. Uncaptured entries take their days from "DIASF".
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 2 days × 300 = 600, negated to -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces the captured result to be non-positive. A Cap2 of 500 becomes -500,
                    ' and a Cap2 of -500 stays -500.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' The days come from "DIASF" and are priced and negated: for example, 3 × 300
                    ' × -1 = -900.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                ' The deduction is fully taxable, so Gravado carries the same negative value as
                ' Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, applied to "02B", with "DINCAP" as the
    ''' day-count concept.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive Cap2 is negated here, so 450 becomes -450.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total

                    ' Example: 4 days in "DINCAP" × 300 × -1 = -1200.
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
    ''' Same deduction pattern, applied to "02C", with the day count kept in "DIASM".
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps a captured Cap2 negative, whatever sign it was entered with.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total

                    ' Example: 7 days in "DIASM" × 250 × -1 = -1750.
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
    ''' Same deduction pattern, applied to "02D", with "DIAST" holding the days.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Normalizes the captured amount to a negative value.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total

                    ' Example: 2 days in "DIAST" × 400 × -1 = -800.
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
    ''' Same deduction pattern, applied to "02E", with the days stored in and read from "DIASO".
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is flipped so the concept always deducts.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total

                    ' Example: 1 day in "DIASO" × 300 × -1 = -300.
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
    ''' Same deduction pattern, applied to "02F", with "DIASP" as the companion day count.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces a captured positive amount negative.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total

                    ' Example: 5 days in "DIASP" × 200 × -1 = -1000.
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
    ''' Same deduction pattern, applied to "02G", with "DIASR" as the day count.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured positive amount is turned into a deduction.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total

                    ' Example: 1 day in "DIASR" × 300 × -1 = -300.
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
    ''' Suspension deduction in "02H", linked to "DIASS". It differs from the other deductions in
    ''' two ways: Cap3 is a third captured fallback, and no sign normalization follows.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        ' Only this Cap1 path and the uncaptured path negate: for example, 2 days
                        ' × 300 give -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2, and Cap3 below, are stored with the sign they were entered with. A
                        ' Cap2 of 600 stays 600 here.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total

                    ' Example: 3 days in "DIASS" × 300 × -1 = -900.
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
    ''' Paid leave in "02I", linked to "DIASC". Unlike the deductions above, the result is positive.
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
                    If .Cap1 <> 0 Then
                        ' Captured days go to DIASC and are paid at the daily wage, as on the
                        ' non-captured path; the amount is positive.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total

                    ' Example: 2 days in "DIASC" × 300 = 600.
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave in "02P", linked to "DPXP". It is a positive amount priced at SueldoDiario,
    ''' like p_02I_PermisoCSueldo.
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
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        ' Example: 5 captured days × 300 = 1500, with "DPXP" set to 5.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total

                    ' Uncaptured days are read from "DPXP" and paid at the daily wage.
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions in "03". A captured Cap1 is the amount itself. When not captured, the Total
    ''' already held by the entry is left unchanged.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones
        'DESC: CALCULA EL 3er. CONCEPTO DE TNS

        Try

            With mCONCEPTOS

                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                ' The whole commission is taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra rooms in "04". Total is reset to 0 first. A captured Cap1 counts rooms priced at
    ''' gPARAMS02.CuartosExtras, and Cap2 is a direct amount. Uncaptured entries take the room count
    ''' and the cost from a period query in CLS_CALCULO.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras
        Dim dt As New DataTable
        Try

            With mCONCEPTOS

                Dim dr As DataRow
                Dim vig_total As Double = 0
                Dim cuartos As Integer = 0

                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Example: 3 rooms at a CuartosExtras rate of 150 give 450.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    ' The query is keyed by company, worker key, the period's start and end dates,
                    ' the room rate, and the upper-cased form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                                                          mTRABAJADOR.Clave.Trim(), _
                                                          mPERIODO.FechaInicial, _
                                                          mPERIODO.FechaFinal, _
                                                          gPARAMS02.CuartosExtras, _
                                                          gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    ' If the query returns Nothing, Cap1 keeps its old value and Total stays at
                    ' the 0 set above.
                    If Not dt Is Nothing Then
                        With dt
                            If .Rows.Count > 0 Then
                                ' Only the first row is read.
                                dr = .Rows(0)

                                ' A DBNull column counts as 0. IIf evaluates both branches, but
                                ' each branch only reads the row, so that is harmless here.
                                vig_total = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                cuartos = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                            End If
                        End With

                        ' If the table has no rows, cuartos and vig_total are still 0, so Cap1 and
                        ' Total both become 0.
                        .Item("04").Cap1 = cuartos
                        .Item("04").Total = vig_total
                    End If
                End If

                ' The whole amount is taxable.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days in "05", with the day count in "DPEND". Both Totals are reset to 0 first. A
    ''' captured "DPEND" wins over a captured "05", and an automatic calculation applies only when
    ''' neither is captured.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_05_DiasPendientes
        'DESC: CALCULA LOS DIAS PENDIENTES

        Try

            With mCONCEPTOS

                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' If "DPEND" is captured with Cap1 = 0, both Totals stay 0 and "05".Cap1 is
                    ' not changed.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 4 days × 300 = 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' A captured "05" Cap1 is taken as a ready amount, not as days.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Automatic days apply only when the worker had no perceptions in the
                        ' previous period and the last movement is "A" or "R".
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall within the previous period's start and
                            ' end dates, inclusive.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear returns the day difference. Example: a
                                ' movement on the 10th and a period starting on the 16th give 6
                                ' days; at 300 a day, that is 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' Clamps the count at 0 when the period starts before the movement
                                ' date.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If


                ' The pending-days amount is fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Infonavit refund in "06". A captured Cap1 is the amount; otherwise the existing Total is
    ''' kept.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        'DESC: CALCULA REMBOLSO INFONAVIT

        Try

            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole refund is exempt, so Gravado is set to 0 rather than derived from
                ' Total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

End Class
