' Computes one worker's earning concepts for a payroll run: salary, seventh day, absence and leave
' days, fees, commissions, extra rooms, pending days and an Infonavit refund. Every function works
' on the concept collection passed in, writing Cap1, Total, Exento and Gravado into the concept
' named by its code; several read day counts from helper concepts such as DVIG, SEPD, DIASF or
' DPEND. None has a Return statement, so each returns Nothing and its result lives only in the
' concept objects. For most concepts flagged Capturado, a nonzero Cap1 is taken as days or units
' times a rate, a nonzero Cap2 as the amount itself, and otherwise zero. Some functions also write
' into other concepts (DNOM, SEPD, PGR1 and the day counters), so call order matters: p_01_Sueldo
' must run before p_02_SeptimoDia. Each function catches its own errors and shows them in a
' message box, and any values already written stay in place.
Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    Private OPERACION As String    '---NO BORRAR, SE USAN PARA GENERAR EL STRING DE LOS CALCULOS

#Region "percepciones"


    'SUELDO
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
        ' Salary is days times the daily salary. When captured, Cap1 gives the days or Cap2 a
        ' ready amount. Without capture, the days come from DVIG. In payroll mode "N" with a
        ' salary-validity movement, the worker's vig_sueldo_diario becomes the whole Total
        ' instead.
        Try
            'p_01
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PE As CLS_PERIODO = mPERIODO
            ' *************************************************************************************************
            ' --- Capturados
            ' *************************************************************************************************
            If CC("01").Capturado Then
                If CC("01").Cap1 <> 0 Then
                    ' Captured days are assigned to DNOM, not added, while p_02_SeptimoDia adds
                    ' its captured days to DNOM with +=, so this must run first for both to count.
                    CC("DNOM").Total = CC("01").Cap1
                    ' Example: SueldoDiario 300 and Cap1 7 give Total 2100 and DNOM 7.
                    CC("01").Total = TR.SueldoDiario * CC("01").Cap1
                ElseIf CC("01").Cap2 <> 0 Then
                    ' Cap2 is a fixed amount used as is; DNOM is left untouched in this case.
                    CC("01").Total = CC("01").Cap2
                Else
                    ' A captured concept with both fields zero pays no salary this period.
                    CC("01").Total = 0
                End If
            Else
                '*******************************************************************************************
                ' --- DIAS TRABAJADOS
                '****************************************************************************************
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Cap1 receives the DVIG total as the days worked, and the days-times-salary
                    ' formula below uses it.
                    CC("01").Cap1 = CC("DVIG").Total
                Else
                    CC("01").Cap1 = CC("DVIG").Total
                End If
                ' Loads the worker's basic kardex before the salary-validity check on the next
                ' line.
                TR.LoadKardexBasico()
                ' And, unlike AndAlso, evaluates GetValidaSueldosVigenciaMovimiento even when modo
                ' is not "N"; only a valid movement together with modo "N" takes the validity
                ' path.
                If TR.GetValidaSueldosVigenciaMovimiento(TR.ClaveCompania.Trim, PE.TipoNomina.ToString.Trim) = True And modo = "N" Then
                    TR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TR, PE.TipoNomina.ToString.Trim)
                    ' After MovimientoEnPeriodoActualVigenciasSueldoDiario is called with the
                    ' worker, Total takes vig_sueldo_diario directly, without multiplying by Cap1.
                    CC("01").Total = TR.vig_sueldo_diario
                Else
                    ' Normal case: 15 DVIG days at 300 give 4500.
                    CC("01").Total = TR.SueldoDiario * CC("01").Cap1
                End If
            End If
            CC("01").Exento = 0
            ' Salary is fully taxable: Exento is 0, so Gravado equals Total.
            CC("01").Gravado = CC("01").Total - CC("01").Exento
        Catch ex As Exception : MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assimilated fees are only a captured amount: Cap1 replaces Total when Capturado, otherwise
    ''' Total keeps what it already held. Total is then added to the PGR1 subtotal with +=, so each
    ''' call adds again, and calling this twice for one worker counts the amount twice in PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables


        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                'SubTotales
                .Item("PGR1").Total += .Item("01B").Total

                'Para efectos de Imss:
                .Item("01B").Exento = 0
                ' Fully taxable, so Gravado equals Total.
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function


    '2-septimo dia
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia

        '*****************************************************************************************
        ' --- p_02 Septimo dia que se capturo manualmente
        ' --- del periodo
        '****************************************************************************************
        Try
            ' The seventh day is days times the daily salary. A captured Cap1 also feeds DNOM and
            ' SEPD; without capture, the days are read from SEPD.
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        ' Example: Cap1 1 at 300 gives 300, DNOM grows by 1 and SEPD.Total becomes
                        ' 1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' += keeps the days already placed in DNOM by p_01_Sueldo.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so later readers of
                        ' SEPD see the captured value.
                        mCONCEPTOS("SEPD").Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 is an amount, and DNOM and SEPD stay as they were.
                        .Total = .Cap2

                    Else
                        .Total = 0
                    End If
                Else                                ' Calcula el septimo dia
                    ' With PagoVigencia "NO" the days come from the SEPD Cap1 field; any other
                    ' setting reads the SEPD Total instead.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Example: 2 days at 300 give 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absences reduce pay: Total is the negative of days times the daily salary. A
    ''' captured Cap1 also overwrites the DIASF day counter; without capture the days come from
    ''' DIASF. The same pattern, each with its own concept and counter, is repeated in p_02B through
    ''' p_02G.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust

        '---faltas

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASF.Total is overwritten with the captured days, and any later reader
                        ' of DIASF sees that count.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 2 days at 300 give -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 may be entered as a positive amount; the check below turns it
                        ' negative.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces captured results to count as a deduction: Cap2 500 becomes -500. A
                    ' Cap1 result from positive days is already negative, and a negative Cap2 is
                    ' kept.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    ' Cap1 records the day count used, so it matches DIASF.Total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                ' Gravado equals the negative Total, since Exento is 0.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG

        '---enfermedad general

        Try
            ' Sick-leave incapacity follows the p_02A pattern with DINCAP as its day counter:
            ' negative Total, captured Cap1 written to DINCAP, captured results forced negative.
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Example: Cap2 800 becomes -800.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Example: DINCAP 3 at 300 gives -900.
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function


    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad

        '---maternidad

        Try
            ' Maternity incapacity uses DIASM as its day counter, with the same negative-days
            ' rule.
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' DIASM 0 gives Total 0, and Cap1 is set to 0 as well.
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function


    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT

        '---riesgo de trabajo

        Try
            ' Work-risk incapacity uses DIAST; a captured Cap1 also overwrites DIAST.Total.
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Example: DIAST 5 at 300 gives -1500.
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function


    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario

        '---permiso solidario

        Try
            ' Solidarity leave uses DIASO as its day counter, with the same negative-days rule and
            ' sign check.
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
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


    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo

        '---permiso sin sueldo

        Try
            ' Unpaid leave uses DIASP as its day counter; each day removes one daily salary.
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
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


    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos

        '---retardos

        Try
            ' Late arrivals use DIASR and are charged as whole days of salary per unit: 1 unit at
            ' 300 gives -300.
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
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

    '--02H Suspendido
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido
        '---S Suspendido
        Try
            ' Suspension follows the negative-days rule with DIASS, but has a third amount field:
            ' Cap3 is used only when Cap1 and Cap2 are both zero. Cap2 and Cap3 amounts are stored
            ' with the sign they were entered with.
            With mCONCEPTOS("02H")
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
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    ' Example: DIASS 4 at 300 gives -1200.
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo

        '---permiso con sueldo

        Try
            ' Paid leave records its captured days in DIASC. Captured results are forced negative
            ' by the check below, as in p_02A.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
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

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                               ByVal mPERIODO As CLS_PERIODO, _
                                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        '---permiso de paternidad

        Try
            ' Paternity leave is paid, so Total is positive: DPXP days (or a captured Cap1, which
            ' also overwrites DPXP.Total) times the daily salary. A captured Cap2 is kept as
            ' entered.
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Example: 5 days at 300 give 1500.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '3-comisiones
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones

        ' When captured, Cap1 replaces the commissions Total. Otherwise Total is left exactly as
        ' it arrived and is only split into Exento 0 and Gravado.
        Try
            ' comision: la funcion COM-VAR acaba de sumar estos datos aqui
            With mCONCEPTOS
                'p_03
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                'p_03.exento .03
                'PERCEPCIONES EXENTAS 
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception : MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function


    '4-cuartos extras
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras
        ' Extra rooms are units times a rate. A captured Cap1 uses gPARAMS02.CuartosExtras as the
        ' per-room rate; otherwise the count and cost come from CLS_CALCULO.CalculoCuartosExtras
        ' for the worker's company and key over the period dates.
        Try
            Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PE As CLS_PERIODO = mPERIODO

            Dim dtCuartos As New DataTable
            Dim drCuartos As DataRow

            Dim dblTOTAL_CUARTOS_EXTRAS As Double = 0
            Dim intTOTAL_CUARTOS As Integer = 0

            ' Reset first, so that if the query returns Nothing, Total stays 0 rather than an
            ' earlier value, while Cap1 is left as it was.
            CC("04").Total = 0
            If CC("04").Capturado Then
                If CC("04").Cap1 <> 0 Then
                    ' Example: 3 rooms at a rate of 150 give 450.
                    CC("04").Total = CC("04").Cap1 * gPARAMS02.CuartosExtras
                ElseIf CC("04").Cap2 <> 0 Then
                    CC("04").Total = CC("04").Cap2
                Else
                    CC("04").Total = 0
                End If
            Else

                ' The query also receives the rate and the upper-cased form code; only its
                ' COSTO_TOTAL and TOTAL_CUARTOS columns are read.
                dtCuartos = CLS_CALCULO.CalculoCuartosExtras(TR.ClaveCompania.Trim, TR.Clave.Trim, _
                        PE.FechaInicial, PE.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                If Not dtCuartos Is Nothing Then
                    ' With zero rows both locals keep 0, so Cap1 and Total are still written, as
                    ' 0.
                    If dtCuartos.Rows.Count > 0 Then

                        ' RECUPERAR INFORMACION NECESARIA PARA DETERMINAR LA CANTIDAD DE CUARTOS EXTRAS A PAGAR
                        drCuartos = dtCuartos.Rows(0) ' Se obtiene la unica fila de resultados

                        ' A DBNull cost or count becomes 0. IIf returns Object, which is converted
                        ' implicitly into the Double and Integer locals.
                        dblTOTAL_CUARTOS_EXTRAS = IIf(Not IsDBNull(drCuartos("COSTO_TOTAL")), drCuartos("COSTO_TOTAL"), 0)
                        intTOTAL_CUARTOS = IIf(Not IsDBNull(drCuartos("TOTAL_CUARTOS")), drCuartos("TOTAL_CUARTOS"), 0)

                    End If
                    ' Only the first row is used: Cap1 gets the room count and Total the cost as
                    ' returned, without multiplying here.
                    CC("04").Cap1 = intTOTAL_CUARTOS
                    CC("04").Total = dblTOTAL_CUARTOS_EXTRAS
                End If
            End If
            CC("04").Exento = 0
            CC("04").Gravado = CC("04").Total - CC("04").Exento

        Catch ex As Exception : MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '5-dias pendientes
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
                                        'Implements I_FORMULARIO.p_05_DiasPendientes
        Try
            ' Pending days are paid as days times the daily salary and are checked from three
            ' sources in order: a captured DPEND with nonzero Cap1, then a captured amount in
            ' concept 05, then an automatic count. The automatic count applies only to a worker
            ' with no perceptions in the previous period whose last movement, A or R, fell within
            ' that period.
            With mCONCEPTOS
                'p_05
                '------------------------------------------------------------------------- 
                '---determinar # de días pendientes
                '------------------------------------------------------------------------- 
                .Item("DPEND").Total = 0
                ' Both concepts are reset, so any path that sets nothing leaves 05 at 0. For
                ' example, a captured DPEND with Cap1 0 gives 0 even if 05 is also captured.
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: DPEND Cap1 4 at 300 gives 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' Here Cap1 of concept 05 is an amount, not days, and it is used only
                            ' when DPEND is not captured.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        'Si es una reingreso que pago y no pago el periodo anterior..
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            'verificar si el movimiento sea dentro del periodo anterior..
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                ' Counts the days from the movement date to the start of this
                                ' period: a movement on the 10th and a period starting on the 16th
                                ' give 6, and 6 days at 300 give 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                                                mTRABAJADOR.FechaUltimoMov, _
                                                                mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, so it is clamped to 0.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If


                End If

                'p_05.exento .05
                .Item("05").Exento = 0
                ' Fully taxable, so Gravado equals Total.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' An error is only shown to the user; the resets of DPEND and 05 made above stay in
            ' place.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
                                           'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            ' For the Infonavit refund, a captured Cap1 replaces Total; otherwise the existing
            ' Total is kept. The whole amount is exempt.
            With mCONCEPTOS
                'p_06 APROVECHAMIENTO DE REINTRO DE INFONAVIT
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                'p_06 exento al 100%
                .Item("06").Exento = .Item("06").Total
                ' Gravado is set to 0 directly rather than as Total minus Exento; the result is
                ' the same, e.g. Total 500 gives Exento 500 and Gravado 0.
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


#End Region


End Class
