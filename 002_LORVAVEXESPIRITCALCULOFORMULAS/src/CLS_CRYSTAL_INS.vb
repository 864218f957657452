' Computes individual payroll concepts for one worker and one period, each Public Function filling
' in one entry of the shared concept collection keyed by a code such as "01" or "02A". Most
' methods follow the same path: when the entry is marked Capturado, its Cap1, Cap2 or Cap3 value
' is used, where Cap1 is usually a day count multiplied by SueldoDiario and the others are plain
' amounts; otherwise a day count is read from a companion entry. Each method writes Total, zeroes
' Exento and sets Gravado equal to Total, and the earning concepts 01, 01A, 01B, 03 and 04 also
' add into the running PGR1 sum. The methods share state only through the mCONCEPTOS entries, so
' the caller must reset accumulators, and any entry read here, such as SEPD or DIASF, must be
' filled before the method that reads it.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Sets the base salary concept "01" and adds it to PGR1. A captured day count in Cap1 wins
    ''' over a captured amount in Cap2. Without capture, the day count comes from DVIG. In mode "N",
    ''' a salary-validity lookup on the worker can replace the days-times-rate product with
    ''' vig_sueldo_diario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal modo As String) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01_Sueldo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured path: Cap1 is a day count and Cap2 is a fixed amount, and Cap1
                    ' takes priority when both are non-zero.
                    If .Item("01").Capturado Then
                        If Not .Item("01").Cap1 = 0 Then
                            ' DNOM is overwritten here, not added to, so p_02_SeptimoDia must run
                            ' after this method for its += on DNOM to survive. Example: Cap1 = 7
                            ' and SueldoDiario = 300 give DNOM = 7 and Total = 2100.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf Not .Item("01").Cap2 = 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' With nothing captured in either field, the concept is forced to zero
                            ' rather than keeping a previous Total.
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Both uncaptured branches copy DVIG.Total into Cap1 as the day count.
                        ' Only when DVIG itself was not captured is the salary-validity lookup
                        ' tried.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            '----- variable para capturar la vigencia de sueldo diario 06/01/2013
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' Kardex data is loaded before the validity check and the movement
                            ' call that follow.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so the validity query runs even
                            ' when modo is not "N". Only when both conditions hold does Total come
                            ' from vig_sueldo_diario after the movement call, and that value is
                            ' used as-is, not multiplied by Cap1.
                            If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N") Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Fallback is the days from DVIG times the daily salary. For
                                ' example, 15 days at 300 give 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' Nothing of the base salary is exempt, so Gravado equals Total. Every method
                    ' in this class ends with this same Exento and Gravado pair.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 accumulates with +=, so it must be reset before a run and each earning
                    ' method called once; calling this twice counts the salary twice. An exception
                    ' earlier in the Try skips this line.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Errors are only shown in a dialog and then swallowed, so the concept entries can be
            ' left partly updated while the caller carries on.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee concept "01A": a captured Cap1 is taken as the full amount, not as days. Otherwise the
    ''' worker's monthly salary is used. Either way the result is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01A_Honorarios
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' No proration is applied: SueldoMensual is used whole, whatever the length of
                    ' the period.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' PGR1 is updated before Exento and Gravado are set, which is harmless because
                ' only Total is read here.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assimilated-fee concept "01B" is only recalculated when captured, using Cap1 as an amount.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01B_HonorariosAsimilables
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' Without capture, Total keeps whatever value it already held, and that value is
                ' still added to PGR1, so a leftover Total would be counted.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept "02" is a day count times SueldoDiario. Captured Cap1 days also feed
    ''' DNOM and SEPD; otherwise the day count is read back from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02_SeptimoDia
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Priority is Cap1 days, then the Cap2 amount, then the Cap3 amount. For
                    ' example, Cap1 = 1 at 300 gives 300, while Cap1 = 0 and Cap2 = 250 gives 250.
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to the DNOM day count that p_01_Sueldo assigns, so 7 salary days
                        ' plus 1 seventh day leave DNOM at 8.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total records the captured days, so the uncaptured branch on a
                        ' later pass reads the same count when PagoVigencia is not "NO".
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The global parameter picks the source of the day count: SEPD.Cap1 when
                    ' PagoVigencia is exactly "NO", otherwise SEPD.Total. Any other text,
                    ' including a different case, takes the second branch.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' mCONCEPTOS.Item("02") is the With target itself, so these two lines act the same
                ' as .Exento and .Gravado.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence concept "02A" produces a negative amount. The day count is kept in DIASF
    ''' and multiplied by SueldoDiario and -1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02A_FaltaInjust
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    ' Cap1 days are stored in DIASF and deducted. Cap2 and Cap3 are copied with
                    ' their own sign, so a deduction entered there must already be negative to
                    ' reduce pay.
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: Cap1 = 2 at SueldoDiario 300 gives DIASF = 2 and Total = -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the day count is read from DIASF and copied into Cap1,
                    ' keeping Cap1 consistent with the days behind Total.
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
    ''' Sick-leave concept "02B" follows the p_02A pattern with DINCAP as its day-count entry. Cap1
    ''' days give a negative days-times-salary Total, Cap2 or Cap3 are taken as signed amounts, and
    ''' without capture DINCAP supplies the days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        ' Writing DINCAP here makes the captured day count visible to any later
                        ' reader of that entry.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Example: DINCAP.Total = 3 at 300 gives Cap1 = 3 and Total = -900, and a zero
                    ' count yields zero.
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
    ''' Concept "02C" repeats the absence pattern with DIASM holding the days. The deduction is the
    ''' days times SueldoDiario, negated.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: 5 days in DIASM at 200 give Total = -1000.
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
    ''' Concept "02D" repeats the absence pattern with DIAST as its day-count entry. Captured Cap1
    ''' days set DIAST and are deducted at the daily salary.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02E" repeats the absence pattern with DIASO as its day-count entry, producing a
    ''' negative days-times-salary Total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02F" repeats the absence pattern with DIASP as its day-count entry. Each day is
    ''' deducted at the full SueldoDiario.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02F_PermisoSSueldo
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02G" repeats the absence pattern with DIASR as its day-count entry. Each unit in
    ''' Cap1 or DIASR is charged as a whole day's salary, negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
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
    ''' Concept "02H" repeats the absence pattern with DIASS as its day-count entry, producing a
    ''' negative Total.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02I" uses the same day-count flow through DIASC but keeps the sign positive, so its
    ''' days add pay instead of deducting it.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: Cap1 = 2 at 300 gives DIASC = 2 and Total = +600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02P": a captured Cap1 is taken as an amount, and Cap2 and Cap3 are ignored. Without
    ''' capture, the days in DPXP are paid at SueldoDiario with a positive sign.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        ' Unlike the day-based concepts, Cap1 is not multiplied by the salary
                        ' here, and no day-count entry is written.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Example: DPXP.Total = 5 at 300 gives Cap1 = 5 and Total = 1500.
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
    ''' Concept "02J" repeats the absence pattern with DIASX as its day-count entry, producing a
    ''' negative days-times-salary Total.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02J_DescansoXVac
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commission concept "03" takes the first non-zero value of Cap1, Cap2 and Cap3 as an amount,
    ''' without checking Capturado, and then adds it to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_03_Comisiones
        Try
            With mCONCEPTOS
                ' When all three are zero, no branch runs and Total keeps its earlier value, which
                ' is still added to PGR1.
                If Not .Item("03").Cap1 = 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf Not .Item("03").Cap2 = 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf Not .Item("03").Cap3 = 0 Then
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

    ''' <summary>
    ''' Extra-rooms concept "04": captured data gives the room count times the
    ''' gPARAMS02.CuartosExtras rate plus a captured extra amount. Otherwise a calculation query
    ''' returns the room count and total cost for the period. The result is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_04_CuartosExtras
        ' The query result replaces this table in the uncaptured path; in the captured path it
        ' stays an empty table.
        Dim tabla_Cuartos_extras As New DataTable
        Try
            With mCONCEPTOS
                Dim mDATAROW_SUELDOS As DataRow
                Dim suma_IMPORTES_C106 As Double = 0 'SUMA DE LA TABLA COSTO_TOTAL DE SP_CALCULO_CUARTOS_EXTRAS
                Dim total_CUARTOS_C106 As Integer = 0 'SUMA DE CUARTOS_TOTAL " CAMBIA EL 12/ABRIL/2010
                ' Total is reset to zero first, so when the query returns Nothing the concept adds
                ' nothing to PGR1.
                .Item("04").Total = 0 'CUARTOS_EXTRAS
                If .Item("04").Capturado Then
                    ' Example: Cap1 = 3 rooms at a rate of 150 plus Cap2 = 50 gives 3 * 150 + 50 =
                    ' 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras 'COSTO
                    .Item("04").Total += .Item("04").Cap2 'IMPORTE
                Else
                    ' The query is keyed by the trimmed company and worker keys, the period's
                    ' start and end dates, the room rate and the upper-cased, trimmed form key.
                    tabla_Cuartos_extras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not tabla_Cuartos_extras Is Nothing Then
                        If tabla_Cuartos_extras.Rows.Count > 0 Then
                            ' Only the first row is read, and any further rows are ignored.
                            mDATAROW_SUELDOS = tabla_Cuartos_extras.Rows.Item(0)
                            ' DBNull columns become 0. IIf evaluates both of its arguments, and
                            ' its Object result is converted to the variable's type on assignment.
                            suma_IMPORTES_C106 = IIf(Not IsDBNull(mDATAROW_SUELDOS.Item("COSTO_TOTAL")), mDATAROW_SUELDOS.Item("COSTO_TOTAL"), 0)
                            total_CUARTOS_C106 = IIf(Not IsDBNull(mDATAROW_SUELDOS.Item("TOTAL_CUARTOS")), mDATAROW_SUELDOS.Item("TOTAL_CUARTOS"), 0)
                        End If
                        ' This runs even when the table has no rows, and then Cap1 and Total are
                        ' set to 0 from the initial values.
                        .Item("04").Cap1 = total_CUARTOS_C106
                        .Item("04").Total = suma_IMPORTES_C106
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
