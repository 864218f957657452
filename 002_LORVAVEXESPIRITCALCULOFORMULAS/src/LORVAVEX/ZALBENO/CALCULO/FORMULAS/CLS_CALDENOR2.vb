' Computes the payroll amount of each pay concept for one worker in one period. Each method reads
' and writes entries of a shared concept collection keyed by short codes. When a concept is marked
' Capturado, its amount comes from the entered values: Cap1 as a day count times the daily salary,
' or else Cap2 or Cap3 as a direct amount. Otherwise the day count is taken from a companion
' day-count concept, and the amount is rebuilt from that count and the worker's daily salary.
' Every method sets Exento to 0, so Gravado equals Total. Several methods add their Total into the
' PGR1 accumulator or write day counts that other methods read, so the caller's order of calls and
' single invocation per run matter.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_VARIABLES
Imports LORVAVEX.ZALBENO.CONEXION
Imports System.Math
Imports LORVAVEX.ZALBENO.CALCULOS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS 'CLS_CALDENOR2
    Partial Public Class CLS_CALDENOR2
        Implements I_FORMULARIO
        Private OPERACION As String

        ''' <summary>
        ''' Works out the base salary concept "01". Worked example for the captured day count:
        ''' SueldoDiario 300 and Cap1 7 give Total 2100, and DNOM.Total is set to 7. DNOM is
        ''' assigned here but only added to in p_02_SeptimoDia, so this method has to run before
        ''' that one, or the seventh-day days are overwritten. When nothing was entered, the day
        ''' count comes from DVIG.Total. The modo argument then selects between a salary-validity
        ''' result computed on the worker and the plain product of days and salary.
        ''' </summary>
        Public Overloads Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) 'CLS_CALDENOR2
            '
            Try
                With mCONCEPTOS
                    ' Among the entered values, Cap1 (days) takes priority over Cap2 (a direct
                    ' amount). If both are zero, the concept pays nothing.
                    If .Item("01").Capturado Then
                        If Not (.Item("01").Cap1 = 0) Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf Not (.Item("01").Cap2 = 0) Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Both the captured-DVIG branch and the fallback copy DVIG.Total into
                        ' Cap1. This keeps the stored day count in step with the validity figure
                        ' even when the amount ends up coming from elsewhere.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total

                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' The worker's basic kardex is loaded just ahead of the
                            ' salary-validity check. That check and the vigencia call that follows
                            ' act on the same worker object.
                            mTRABAJADOR.LoadKardexBasico()

                            ' Because this uses And rather than AndAlso,
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". Only when the check returns True and modo is "N" is the
                            ' vigencia amount used.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = _
                                True And modo = "N" Then

                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)

                                ' vig_sueldo_diario is stored as the Total exactly as the worker
                                ' object holds it after the previous call. It is not multiplied by
                                ' Cap1, unlike every other branch here.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                            Else

                                ' Fallback when the validity check fails or modo is not "N". For
                                ' example, a DVIG of 15 days at a salary of 300 gives 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            End If
                        End If

                    End If

                    ' Exento is fixed at zero, so the whole Total of salary counts as Gravado.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 accumulates with +=, so running this method twice in one calculation
                    ' counts the salary twice in that total.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            Catch ex As Exception
                ' Any exception is shown in a message box and swallowed. Fields already assigned
                ' before the failure keep their values, and the calculation continues.
                MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Works out concept "01A". An entered Cap1 is taken as the amount itself, not as days.
        ''' Without an entry, the worker's monthly salary is paid in full, for example 9000 when
        ''' SueldoMensual is 9000. The result is then added to PGR1.
        ''' </summary>
        Public Overloads Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' Adding to PGR1 before Exento and Gravado are set has no effect on the sum,
                    ' because only Total is read here.
                    .Item("PGR1").Total += .Item("01A").Total
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = (.Item("01A").Total) - .Item("01A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "01B". Only an entered Cap1 changes Total. When the concept is not
        ''' captured, Total keeps whatever value it already held in the collection. Unlike 01 and
        ''' 01A, this amount is not added into PGR1.
        ''' </summary>
        Public Overloads Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS
                    If .Item("01B").Capturado Then
                        .Item("01B").Total = .Item("01B").Cap1
                    End If
                    .Item("01B").Exento = 0
                    .Item("01B").Gravado = (.Item("01B").Total) - .Item("01B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the seventh-day concept "02". Entered days pay Cap1 times the daily salary:
        ''' for example, 1 day at 300 gives 300. The same days are added to DNOM and become the SEPD
        ''' total. Without an entry, the days come from SEPD, and gPARAMS02.PagoVigencia decides
        ''' which SEPD field is read. The amount is not added into PGR1.
        ''' </summary>
        Public Overloads Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' Uses += so the seventh days stack on top of the days that
                            ' p_01_Sueldo assigned to DNOM. For example, 6 salary days plus 1
                            ' seventh day leave DNOM at 7.
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            ' SEPD.Total is overwritten rather than accumulated, so it always
                            ' holds the last entered seventh-day count.
                            mCONCEPTOS.Item("SEPD").Total = .Cap1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' When PagoVigencia is exactly "NO", the day count is SEPD's entered Cap1.
                        ' Any other value, including a different casing, uses SEPD.Total instead.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' Exento and Gravado are set through the collection rather than the With
                    ' target. Both refer to the same "02" entry, so the result is identical.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the unjustified-absence concept "02A" as a deduction. The number of days is
        ''' multiplied by the daily salary and negated: for example, 2 days at 300 give -600. Days
        ''' entered through Cap1 are also written to DIASF. Cap2 and Cap3 amounts are stored with
        ''' the sign they were entered with, because no negation is applied to them.
        ''' </summary>
        Public Overloads Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02A")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASF").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, the absence days come from DIASF.Total and are also
                        ' copied into Cap1, so the stored day count matches the amount.
                        .Cap1 = mCONCEPTOS.Item("DIASF").Total

                        If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                            .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        Else
                            .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                    End If

                    ' Exento is zero, so the negative Total carries straight into Gravado as a
                    ' negative taxable amount.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the sickness-disability concept "02B" with the same deduction pattern, using
        ''' DINCAP as its day count. Entered days are written to DINCAP; otherwise DINCAP.Total is
        ''' read back. Either way, the days times the daily salary are negated, so 3 days at 300
        ''' give -900.
        ''' </summary>
        Public Overloads Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02B")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            ' The entered day count is recorded in DINCAP so that later readers of
                            ' that concept see the same figure used for the amount.
                            mCONCEPTOS.Item("DINCAP").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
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
            Catch ex As Exception
                MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the maternity concept "02C" as a deduction, with DIASM as its day count. For
        ''' example, 7 days at 300 give -2100. Cap2 and Cap3 are used as entered, in that order of
        ''' priority, when Cap1 is zero.
        ''' </summary>
        Public Overloads Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02C")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASM").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0

                        End If
                    Else
                        ' Without an entry, Cap1 is refreshed from DIASM.Total before the amount
                        ' is computed from that same value.
                        .Cap1 = mCONCEPTOS.Item("DIASM").Total
                        .Total = (mCONCEPTOS.Item("DIASM").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02D" as a negative amount of days times the daily salary. The day
        ''' count is exchanged with DIAST: it is written there on capture and read from there
        ''' otherwise.
        ''' </summary>
        Public Overloads Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02D")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIAST").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Copies DIAST.Total into Cap1 so that Cap1 always reflects the days the
                        ' deduction was based on.
                        .Cap1 = mCONCEPTOS.Item("DIAST").Total
                        .Total = (mCONCEPTOS.Item("DIAST").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02E" with the deduction pattern, using DIASO for the day count. For
        ''' example, 1 day at 300 gives -300. An entered Cap2 or Cap3 replaces the computed amount
        ''' without being negated.
        ''' </summary>
        Public Overloads Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02E")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASO").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, the days are taken from DIASO.Total, which has to be
                        ' filled before this method runs for a non-zero result.
                        .Cap1 = mCONCEPTOS.Item("DIASO").Total
                        .Total = (mCONCEPTOS.Item("DIASO").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02F" as a deduction of DIASP days times the daily salary. Entered
        ''' days are also written to DIASP. When none of Cap1, Cap2 or Cap3 is non-zero, the concept
        ''' is explicitly set to zero.
        ''' </summary>
        Public Overloads Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02F")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASP").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, Cap1 mirrors DIASP.Total, and the negative amount is
                        ' computed from that count.
                        .Cap1 = mCONCEPTOS.Item("DIASP").Total
                        .Total = (mCONCEPTOS.Item("DIASP").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02G", again as a negative amount of Cap1 times the daily salary. The
        ''' count is exchanged with DIASR. Because Cap1 is multiplied by SueldoDiario, a value of
        ''' 0.5 at 300 gives -150.
        ''' </summary>
        Public Overloads Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                '
                With mCONCEPTOS.Item("02G")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, the count is read from DIASR.Total and stored back
                        ' into Cap1 for consistency.
                        .Cap1 = mCONCEPTOS.Item("DIASR").Total
                        .Total = (mCONCEPTOS.Item("DIASR").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02H" as a deduction. Whatever is entered in Cap1 is written to DIASS
        ''' and multiplied by the daily salary, then negated. For example, 2 at 300 give -600.
        ''' </summary>
        Public Overloads Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try

                With mCONCEPTOS.Item("02H")
                    If .Capturado Then 'Si esta capturado
                        If Not (.Cap1 = 0) Then 'Si Capturó Horas
                            mCONCEPTOS.Item("DIASS").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then 'Si capturó Total
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, DIASS.Total supplies both Cap1 and the base of the
                        ' negative amount.
                        .Cap1 = mCONCEPTOS.Item("DIASS").Total
                        .Total = (mCONCEPTOS.Item("DIASS").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02I" with the same capture rules as the other day concepts, using
        ''' DIASC for the day count. However, no negation is applied, so it adds pay: 2 days at 300
        ''' give +600.
        ''' </summary>
        Public Overloads Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try

                With mCONCEPTOS.Item("02I")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASC").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, DIASC.Total supplies the day count and the positive
                        ' amount.
                        .Cap1 = mCONCEPTOS.Item("DIASC").Total
                        .Total = (mCONCEPTOS.Item("DIASC").Total) * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02P". An entered Cap1 is taken as the amount itself, not as days, and
        ''' Cap2 and Cap3 are ignored. Without an entry, DPXP days are multiplied by the daily
        ''' salary as a positive amount: for example, 5 days at 300 give 1500.
        ''' </summary>
        Public Overloads Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try

                With mCONCEPTOS.Item("02P")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            .Total = .Cap1
                        Else
                            .Total = 0

                        End If
                    Else
                        ' DPXP is only read here. Unlike the other day concepts, this method never
                        ' writes the count back to it.
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        .Total = (mCONCEPTOS.Item("DPXP").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept "02J" as a deduction of days times the daily salary. The day count is
        ''' exchanged with DIASX, in the same way as the absence and disability concepts. For
        ''' example, 4 days at 300 give -1200.
        ''' </summary>
        Public Overloads Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS.Item("02J")
                    If .Capturado Then
                        If Not (.Cap1 = 0) Then
                            mCONCEPTOS.Item("DIASX").Total = .Cap1
                            .Total = (.Cap1) * mTRABAJADOR.SueldoDiario * -1
                        ElseIf Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        ElseIf Not (.Cap3 = 0) Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without an entry, DIASX.Total supplies Cap1 and the day count for the
                        ' negative amount.
                        .Cap1 = mCONCEPTOS.Item("DIASX").Total
                        .Total = (mCONCEPTOS.Item("DIASX").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the commission concept "03" without checking Capturado. The first non-zero
        ''' value among Cap1, Cap2 and Cap3 becomes the Total. If all three are zero, Total keeps
        ''' its previous value. The amount is then added into PGR1.
        ''' </summary>
        Public Overloads Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Try
                With mCONCEPTOS
                    If Not (.Item("03").Cap1 = 0) Then
                        .Item("03").Total = .Item("03").Cap1
                    ElseIf Not (.Item("03").Cap2 = 0) Then
                        .Item("03").Total = .Item("03").Cap2
                    ElseIf Not (.Item("03").Cap3 = 0) Then
                        .Item("03").Total = .Item("03").Cap3
                    End If

                    ' The += means a commission amount left over from an earlier pass is added
                    ' into PGR1 again whenever no Cap value is entered.
                    .Item("PGR1").Total += .Item("03").Total
                    .Item("03").Exento = 0
                    .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the extra-rooms concept "04". An entered Cap1 count is priced at
        ''' gPARAMS02.CuartosExtras, and any Cap2 amount is added on top: 3 rooms at 150 plus 100
        ''' give 550. Without an entry, the cost and room count come from the first row returned by
        ''' CLS_CALCULO.CalculoCuartosExtras for the worker and period dates. The result is added
        ''' into PGR1.
        ''' </summary>
        Public Overloads Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'CLS_CALDENOR2
            Dim dtCuartosExtras As New DataTable
            Try
                With mCONCEPTOS
                    Dim drDatos As DataRow
                    Dim mTOTAL As Double = 0
                    Dim mCAPTURA As Integer = 0
                    ' Total is reset to zero first, so a Nothing result from the query leaves the
                    ' concept at zero instead of a stale amount.
                    .Item("04").Total = 0
                    If .Item("04").Capturado = True Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        .Item("04").Total += .Item("04").Cap2
                    Else
                        ' The query receives the trimmed company and worker keys, the period's
                        ' start and end dates, the per-room rate and the upper-cased form key. Its
                        ' first row is expected to carry COSTO_TOTAL and TOTAL_CUARTOS columns.
                        dtCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal,
                                                                           gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                        If Not (dtCuartosExtras Is Nothing) Then
                            If dtCuartosExtras.Rows.Count > 0 Then
                                drDatos = dtCuartosExtras.Rows(0)
                                ' IIf evaluates both branches, and a DBNull in either column falls
                                ' back to zero. An empty table also leaves both mTOTAL and
                                ' mCAPTURA at zero.
                                mTOTAL = IIf(Not IsDBNull(drDatos("COSTO_TOTAL")), drDatos("COSTO_TOTAL"), 0)
                                mCAPTURA = IIf(Not IsDBNull(drDatos("TOTAL_CUARTOS")), drDatos("TOTAL_CUARTOS"), 0)
                            End If
                            ' These assignments run whenever a table came back, even an empty one.
                            ' In that case Cap1 and Total both become zero.
                            .Item("04").Cap1 = mCAPTURA
                            .Item("04").Total = mTOTAL
                        End If

                    End If

                    ' Only Total feeds PGR1. The room count stored in Cap1 is for reference and is
                    ' not added.
                    .Item("PGR1").Total += .Item("04").Total
                    .Item("04").Exento = 0
                    .Item("04").Gravado = (.Item("04").Total) - .Item("04").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
