' Computes one worker's salary, fee, seventh-day, leave-day, commission and extra-room concepts
' for a period, and each method fills one entry of the shared mCONCEPTOS collection. A Capturado
' entry takes its captured fields: Cap1 as days or a count, and Cap2 or Cap3 as ready amounts.
' Otherwise the days come from counter concepts such as DVIG, SEPD or DIASF, or from worker,
' parameter or database data. Each Total is made fully taxable, and several methods add it into
' PGR1 with +=, so each should run once per calculation. DNOM is assigned by p_01_Sueldo and
' increased by p_02_SeptimoDia, so the salary method must run first for both day counts to remain.
Imports LORVAVEX.ESPIRIT.CALCULO.LOGIC

Partial Public Class CLS_CRYSTAL_DRANORO : Implements I_FORMULARIO


    Private OPERACION As String

#Region "PERCEPCIONES"


#Region "PERCEPCIONES"


    '*******Sueldo Capturado se multiplica por días trabajados
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With wins, so every leading dot below resolves against
                    ' mCONCEPTOS. The worker and the period are referenced by name.
                    With mCONCEPTOS
                        ' On the captured path Cap1 is a day count: it is stored in DNOM and
                        ' multiplied by the daily salary, so Cap1 7 with SueldoDiario 300 gives a
                        ' Total of 2100. Cap2 is used as a ready amount only when Cap1 is zero,
                        ' and with both at zero the salary is 0.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here, not added to. p_02_SeptimoDia later adds
                                ' its days with +=, so running that method before this one would
                                ' lose the seventh-day days.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' When the salary is not captured, the days come from the DVIG
                            ' concept's Total. If DVIG itself was captured, the amount is simply
                            ' those days times the daily salary.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                                ' Loads the worker's movement history before checking whether
                                ' salary changes with effective dates apply to this company and
                                ' payroll type.
                                mTRABAJADOR.LoadKardexBasico()
                                ' And does not short-circuit, so the validity check runs even when
                                ' modo is not "N". The effective-date salary is used only in mode
                                ' "N" with a true result.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                                    ' In that case the Total is vig_sueldo_diario as set by the
                                    ' previous call, and it is not multiplied by Cap1.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1 'capturado por días trabajados (sale de vac)
                                End If
                            End If
                        End If
                        ' No part of the salary is exempt, so the whole Total is taxable.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' Accumulates into PGR1 with +=, so calling this method twice in one
                        ' calculation would count the salary twice.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' Any exception is reported and swallowed. The caller then continues with whatever
            ' values were written before the failure, possibly without the PGR1 addition.
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    '*******sueldo capturado no se multiplica por dias trabajados
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is taken as the fee amount itself, not as days. Otherwise
                ' the worker's monthly salary is paid in full, whatever the number of days in the
                ' period.
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' Fees count toward PGR1 the same way the salary does, so running this method
                ' twice would add them twice.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    '*******Honorarios asimilables capturado no se multiplica,
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the Total. When the entry is not captured, the Total
                ' keeps whatever value the entry already held, and that value is still added to
                ' PGR1.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function


    '*******Septimo día
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                ' A captured Cap1 is a day count. It is paid at the daily salary, added to DNOM
                ' and written to SEPD.Total, so later readers of SEPD see the captured days. Cap2
                ' and then Cap3 are ready amounts, used only when the earlier fields are zero.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, a PagoVigencia of "NO" takes the days from SEPD.Cap1 and
                    ' any other setting uses SEPD.Total. For example, 1 day at SueldoDiario 300
                    ' gives 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Unlike the salary method, this Total is not added to PGR1 here.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function


    '*******Faltas Injustificadas
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                ' A captured Cap1 is a count of absence days. It is written to DIASF and charged
                ' as a negative amount, so 2 days at 250 give -500. Cap2 and Cap3 are stored with
                ' the sign they were captured with.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days are read from DIASF and copied into Cap1, so the
                    ' entry shows the days behind its amount.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    ' Both branches compute the same product, so a count of 15 or more days yields
                    ' the same negative amount as a smaller count.
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If
                End If
                .Exento = 0
                ' Gravado is negative as well, so this entry lowers the taxable amount by the
                ' deducted pay.
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    '*******Incapacidad por enfermedad general
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")

                ' Follows the same captured and derived rules as unexcused absences, with DINCAP
                ' as the day counter. The deduction is the days times the daily salary, negated.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    ' For example, 3 DINCAP days at a daily salary of 200 give -600.
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    '*******incapacidad maternidad
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")

                ' Uses DIASM as the day counter. A captured Cap1 overwrites DIASM; otherwise
                ' DIASM's Total is charged as a negative amount.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    '*******Incapacidad por riesgo de trabajo
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")

                ' DIAST is the day counter here. A captured Cap1 replaces it, and on either path
                ' the days become a negative amount at the daily salary.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    '*******Permiso solidario
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")

                ' Cap1 days are written to DIASO and deducted at the daily salary. Cap2 or Cap3
                ' replace this with a fixed amount only when Cap1 is zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    '*******Permiso sin sueldo
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")

                ' Same deduction rule, using DIASP. A captured entry with all three fields at zero
                ' stays at 0.
                If .Capturado Then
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
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    '*******Retardos
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")

                ' Occurrences are counted in DIASR, and each one is charged as a full daily
                ' salary, negated.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    '*******suspendido
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")

                ' DIASS carries the days for this concept. Both paths charge them as a negative
                ' amount at the daily salary.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    '*******Permiso con sueldo
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")

                ' Paid leave: the captured Cap1 days and the days computed from DIASC below
                ' are both paid, positive, at the daily salary.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Writing the captured days to DIASC keeps that counter equal to Cap1 for
                        ' any later reader.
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
                    ' When not captured, DIASC supplies the days. For example, 2 days at 300 add
                    ' 600.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    '*******Permiso Paternidad CFDI 3.3
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado Then
                    ' Only Cap1 is honoured when the entry is captured. Cap2 and Cap3 are ignored,
                    ' and no day counter is written back.
                    If .Cap1 <> 0 Then
                        ' cap 1 viene dias ya capturados.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DPXP and are paid as a positive
                    ' amount. For example, 5 days at 300 give 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '*******Descanso por vacaciones
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")

                ' These days use DIASX. A captured Cap1 replaces the counter, and the days are
                ' deducted at the daily salary.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    '*******Comisiones
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' There is no Capturado check: the first non-zero value among Cap1, Cap2 and Cap3
                ' becomes the commission. When all three are zero the Total is left unchanged, and
                ' that value still goes into PGR1.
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
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    '*******Cuartos extras
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TABLA As DataTable
        TABLA = New DataTable()
        Try
            Dim DR As DataRow
            Dim Total As Double = 0
            Dim Cuartos As Integer = 0

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Total is reset first, so when no table comes back below, the amount is
                        ' zero rather than a previous value.
                        .Item("04").Total = 0
                        If .Item("04").Capturado Then

                            ' When captured, Cap1 rooms are paid at the configured rate and Cap2
                            ' is added as an extra amount. For example, 3 rooms at 150 plus 50
                            ' give 500.
                            .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                            .Item("04").Total += .Item("04").Cap2

                        Else
                            ' When not captured, CLS_CALCULO computes the worker's room count and
                            ' cost over the period's dates, using the configured rate and the
                            ' upper-cased form key.
                            TABLA = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If TABLA IsNot Nothing Then
                                If TABLA.Rows.Count > 0 Then


                                    ' Only the first row is read. A DBNull in COSTO_TOTAL or
                                    ' TOTAL_CUARTOS counts as 0.
                                    DR = TABLA.Rows(0)
                                    Total = IIf(IsDBNull(DR("COSTO_TOTAL")) = False, DR("COSTO_TOTAL"), 0)
                                    Cuartos = IIf(IsDBNull(DR("TOTAL_CUARTOS")) = False, DR("TOTAL_CUARTOS"), 0)

                                End If

                                ' With an empty table the locals keep their starting zeros, so
                                ' Cap1 and Total become 0. With no table at all, Cap1 keeps its
                                ' previous value.
                                .Item("04").Cap1 = Cuartos
                                .Item("04").Total = Total
                            End If

                        End If
                        ' Like the salary, this amount is added into PGR1 and is fully taxable.
                        .Item("PGR1").Total += .Item("04").Total
                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
