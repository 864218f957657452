' Computes payroll perception concepts for one worker: attendance and productivity bonuses,
' savings fund contributions, interest, returns and settlements, and gasoline and grocery
' vouchers. Each function reads and writes entries of a concept collection keyed by string codes.
' It either takes a captured amount from Cap1 to Cap3 or derives one from the worker, the period,
' global parameters and day counters, then sets the exempt and taxable parts. Several functions
' add into shared accumulators (PGR1, EXEN, EX44), so each should run once per calculation, and
' p_44Z_LIQFAEMPTRAB_ reads 44, 44A and 28, so those must already be computed. None of the
' functions assigns a return value, and every exception is caught and shown in a message box
' instead of reaching the caller.
Imports System.Windows.Forms

Imports ESPIRIT.MOD_PUBLIC

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


#Region "PREMIOS"

    ''' <summary>
    ''' Attendance bonus for concept 41C, mirrored into 40B so both carry the same amount, and added
    ''' into the PGR1 accumulator.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured value is a count of days: Cap1 = 2 with SueldoDiario = 500 gives 41C
                ' = 1000, and 40B is set to 1000 and is fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic bonus only applies to this exact combination of company,
                    ' category, worker type and department. For any other worker, 41C and 40B keep
                    ' whatever Total they already had.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" _
                    And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
                    And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        ' The automatic bonus is one daily wage, and it is lost if the worker has
                        ' any unreconciled absence or any DIASR days. For example, DAUS = 3 and
                        ' DIASO = 2 give Dif = 1, so the total becomes 0. DAUS = DIASO with DIASR
                        ' = 0 keeps the full daily wage.
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        Dim Dif As Double
                        Dif = .Item("DAUS").Total - .Item("DIASO").Total
                        If Dif <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                ' PGR1 is a running sum across bonus functions, so calling this function twice for
                ' the same worker adds 41C twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total

                ' The attendance bonus is always treated as fully taxable.
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus 41D: only a captured Cap1 replaces the total, otherwise the existing
    ''' Total is kept. Either way the amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sales productivity 41E follows the same pattern as 41D: captured Cap1, or the existing
    ''' Total, added into PGR1 and fully taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FONDO_AHORRO_PERCEP_GR_Y_DEVOLUCIONES_GR"

    ''' <summary>
    ''' Employer savings fund contribution (concept 42). It is either captured or computed from
    ''' worked days, capped by a day-based limit, recorded as fully exempt and added to EXEN.
    ''' MOD_CALCULO = "F" switches to settlement handling.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                                 ByVal MOD_CALCULO As String)

        Dim DIAS_FINIQUITO As Double = 0
        Dim Prima_Dominical As Double = 0

        Try
            Dim mPERIODOt As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORt As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                Dim SMG, Vacaciones, Dias_Fondo_Ahorro, Total_Percepcion, Porc_FA, SueldoDia, FARtopado As Double _
                , Prima_Vacacional As Double
                Dim DiasTrab As Integer
                SMG = gPARAMS02.SalarioMinimoZona

                Vacaciones = .Item("DVAC").Total

                ' In settlement mode, vacation days are excluded both from the cap below and from
                ' the fund days.
                If MOD_CALCULO = "F" Then
                    Vacaciones = 0
                End If


                ' Cap on the contribution. SMG * 30 * 10 * 0.13 / 30 reduces to 1.3 * SMG per day,
                ' multiplied by the day counters. With SMG = 100 and DNOM + DIASO = 16 and the
                ' other counters at 0, the cap is 130 * 16 = 2080.
                Prima_Vacacional = SMG * 30 * 10 * 0.13
                Prima_Vacacional = (Prima_Vacacional / 30) * (.Item("DNOM").Total + Vacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                DiasTrab = mPERIODOt.Dias

                ' A captured amount is taken as is from Cap1, without the cap applied below to
                ' computed amounts.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        Total_Percepcion = mCONCEPTOS("42").Total
                    Else
                        Total_Percepcion = 0
                        mCONCEPTOS("42").Total = Total_Percepcion
                    End If
                    ' In settlement mode a concept not flagged for settlement is wiped entirely,
                    ' including its captured values and its Capturado flag, so it contributes 0.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        Total_Percepcion = 0
                        mCONCEPTOS("42").Cap1 = Total_Percepcion
                        mCONCEPTOS("42").Cap2 = Total_Percepcion
                        mCONCEPTOS("42").Cap3 = Total_Percepcion
                        mCONCEPTOS("42").Total = Total_Percepcion
                        mCONCEPTOS("42").Capturado = False
                    End If
                    .Item("42").Exento = Total_Percepcion
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    GoTo L_TERMINA
                ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    GoTo L_TERMINA
                Else
                    Dias_Fondo_Ahorro = .Item("DVIG").Total + Vacaciones + .Item("SEPD").Total + .Item("DPEND").Total
                    DIAS_FINIQUITO = Vacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total


                    Dim Dif As Double

                    Dif = .Item("DAUS").Total - .Item("DIASO").Total
                    ' Fund days are valid days plus the settlement-related days, minus
                    ' unreconciled absences. For example, DVIG = 15 and DAUS = 2 with DIASO = 1,
                    ' and zero for the rest, give 15 + 0 - 1 = 14 days. Negative results are
                    ' clamped to 0.
                    Dias_Fondo_Ahorro = .Item("DVIG").Total + DIAS_FINIQUITO - Dif

                    If Dias_Fondo_Ahorro <= 0 Then
                        Dias_Fondo_Ahorro = 0
                    End If

                    ' Worker types starting with "S" use one percentage and all others use a
                    ' second one.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porc_FA = gPARAMS02.FondoAhorroSp
                    Else
                        Porc_FA = gPARAMS02.FondoAhorroCp
                    End If
                    ' For example, SueldoDiario = 400 with 14 days and a rate of 0.13 gives 728.
                    ' Cap1 stores the day count so it can be seen on the concept.
                    Total_Percepcion = mTRABAJADORt.SueldoDiario * Dias_Fondo_Ahorro * Porc_FA
                    mCONCEPTOS("42").Cap1 = Dias_Fondo_Ahorro
                    mCONCEPTOS("42").Total = Total_Percepcion
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        Total_Percepcion = 0
                        mCONCEPTOS("42").Cap1 = Total_Percepcion
                        mCONCEPTOS("42").Cap2 = Total_Percepcion
                        mCONCEPTOS("42").Cap3 = Total_Percepcion
                        mCONCEPTOS("42").Total = Total_Percepcion
                        mCONCEPTOS("42").Capturado = False
                    End If
                    ' The cap only lowers the local amount. The final Total is rewritten with it
                    ' just below, so the stored 42 also ends up capped.
                    If Total_Percepcion > Prima_Vacacional Then Total_Percepcion = Prima_Vacacional

                End If

                ' Whatever branch ran, the final amount is recorded as fully exempt, mirrored into
                ' EX42 and added to the EXEN accumulator, which leaves Gravado at 0.
                mCONCEPTOS("42").Total = Total_Percepcion
                mCONCEPTOS("EX42").Total = Total_Percepcion
                .Item("EXEN").Total = .Item("EXEN").Total + mCONCEPTOS("EX42").Total

                mCONCEPTOS("42").Exento = Total_Percepcion
                mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                'CONTROL FINIQUITOS CALCULADOS EN QUINCENA NÓMINA = 6
                If mPERIODOt.TipoNomina = 6 Then
                    ' For payroll type 6, concepts 42 and EX42 are zeroed after EXEN has already
                    ' been incremented above.
                    mCONCEPTOS("42").Total = 0
                    mCONCEPTOS("EX42").Total = 0
                    mCONCEPTOS("42").Exento = 0
                    mCONCEPTOS("42").Gravado = 0
                End If

                '13 SUELDO Y  se ejecuta la condición si el trabajador es ejecutiv@

                Dim dr() As DataRow
                ' For company 001, executive workers have the fund amount subtracted from concept
                ' 13. Their flag comes from the extra data table.
                Dim CompEjecutiva As Boolean

                'primero revisamos si es una compañia que pagae sueldo y AQUINALDO
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                    'buscamos si tiene este campo
                    dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    CompEjecutiva = False

                    'solo procedera a buscar el campo si el trabajador existe en la tabla de datos extras
                    If dr.Length > 0 Then
                        ' A missing row or a DBNull in COMP_EJECUTIVA both leave the flag False.
                        CompEjecutiva = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                    End If


                    'ahora si utilizamos este campo para averiguar si es una compañia ejecutiva
                    If CompEjecutiva = True Then

                        'si se encuentra ese monto, le quitamos el factor de fondo de ahorro
                        If .Item("13").Total > 0 Then

                            'se le resta el fondo de ahorro al aguinaldo
                            .Item("13").Total = .Item("13").Total - .Item("42").Total
                            ' For example, 13 = 5000 and 42 = 728 give 4272, and all of it is made
                            ' taxable. For payroll type 6, 42 was zeroed above, so nothing is
                            ' subtracted.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If

                    End If

                End If
            End With

        Catch ex As Exception
            ' The message text uses a label that differs from the function name, so searches by
            ' function name will not find it.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the exclusion jumps. It skips every assignment to 42, EX42, EXEN and 13.
L_TERMINA:
    End Function

    ''' <summary>
    ''' Savings fund interest 42A: a captured value takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or 0 if all are zero. An uncaptured concept keeps its Total.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' Exento and Gravado are both forced to 0 whatever the Total is, so this concept
                ' adds nothing to either the exempt side or the taxable side.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Vales_de_Gasolina_PERCEP_GR"

    ''' <summary>
    ''' Gasoline vouchers on concept 43, with the same pattern as the bonuses: captured Cap1 or the
    ''' existing Total, added to PGR1 and fully taxable. This function takes only three parameters.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Return of the worker's savings fund (concept 44). A captured value takes the first nonzero
    ''' Cap slot. Otherwise the amount comes from GetFAEspecial with type "T" and is all exempt.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS("44")
                ' In the captured branch Exento and Gravado are not touched and keep their
                ' previous values.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim FonAhorroEsp As Double = CLS_TRABAJADORc.GetFAEspecial(Trab.Clave.Trim, _
                                                                              Trab.ClaveTipoNomina.Trim, "T")
                    .Total = FonAhorroEsp
                    .Exento = FonAhorroEsp
                    .Gravado = 0
                    ' EX44 is shared with p_44A_DevolucionFondoAhorroEmpresa, and both functions
                    ' add to it, so it holds the sum of the worker and company returns.
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + FonAhorroEsp
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company share of the savings fund return (concept 44A). It is identical to the worker
    ''' version except that GetFAEspecial is called with type "E".
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim FonAhorroEsp As Double = CLS_TRABAJADORc.GetFAEspecial(Trab.Clave.Trim, _
                                                                              Trab.ClaveTipoNomina.Trim, "E")
                    .Total = FonAhorroEsp
                    .Exento = FonAhorroEsp
                    .Gravado = 0
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + FonAhorroEsp
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Worker savings fund settlement. It writes concept 43, which is the same key that
    ''' p_43_ValesGasolina_ uses, so whichever of the two runs last decides the Total.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured amount is the annual accumulation of 54 minus half of the current
                    ' 71. For example, 10000 - 2000 / 2 = 9000.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings fund settlement on 43A. It uses the same captured-slot rule and the same 54
    ''' and 71 formula as the worker settlement.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Combines the savings fund returns into 44Z. Without capture, 44Z = 44 + 44A + 28. For
    ''' example, 500 + 500 + 200 = 1200.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other captured branches, if all three Cap slots are zero, 44Z keeps
                ' its previous Total instead of being set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                'SE REEMPLAZA CON LA 44Z
                .Item("44").Total = 0
                ' The source concepts are zeroed because 44Z replaces them. A second uncaptured
                ' run would therefore sum zeros and give 0. EX44 is not adjusted here.
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "VALES_DE_DESPENSA_GR"

    ''' <summary>
    ''' Grocery vouchers (concept 45). The amount is prorated by days in the period, capped at a
    ''' multiple of the minimum wage or UMA, and the exempt part is recorded on concept 49.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORt As CLS_TRABAJADORc
        Try
            Dim mPERIODOt As CLS_PERIODO = mPERIODO
            mTRABAJADORt = mTRABAJADOR
            With mCONCEPTOS
                Dim ValesDespensa_Dia, Dias_ValesDespensa, DiasMesLaborados, CantValesDespensa, ValesDespensa, _
                SMDF, Dias, Vacaciones, ValesDespensaT, PRIMA_DOMINICAL, PORVACACIONAL, PRIMA_DOMINICALT As Double
                Dim LUNES_FERIA, LUNES_NAVIDAD, JUEVES_SANTO, VIERNES_SANTO As Double

                ' Despite its name, Vacaciones holds period days: DVIG + DVAC + SEPD + DPEND minus
                ' the unreconciled absences (DAUS - DIASO).
                Vacaciones = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total _
                + .Item("DPEND").Total

                Dim Dif As Double

                Dif = .Item("DAUS").Total - .Item("DIASO").Total
                Vacaciones = Vacaciones - Dif

                ' A worker hired inside the period gets the inclusive day count from the hire
                ' date. For example, hired on the 10th with a period ending on the 15th gives
                ' DateDiff 5 + 1 = 6 days.
                If mTRABAJADORt.FechaIngreso >= mPERIODOt.FechaInicial And _
                   mTRABAJADORt.FechaIngreso <= mPERIODOt.FechaFinal Then
                    Vacaciones = DateAndTime.DateDiff(DateInterval.Day, mTRABAJADORt.FechaIngreso, mPERIODOt.FechaFinal) + 1

                End If

                DiasMesLaborados = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual _
                + mANUALES("DPEND").AcumuladoMensual

                Dif = mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual
                DiasMesLaborados = DiasMesLaborados - Dif

                Dias = Vacaciones + DiasMesLaborados

                'DIAS TOPE DEL MES
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODOt.FechaInicial), Month(mPERIODOt.FechaInicial))

                'OBTENER EL SALARIO MINIMO DEL DISTRITO FEDERAL
                SMDF = IIf(mTRABAJADORt.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, _
                           gPARAMS02.SalarioMinimoDf)
                ' The cap is 15 days of that base plus pending days. For example, 100 * (15 + 0) =
                ' 1500.
                ValesDespensaT = SMDF * (15 + mCONCEPTOS("DPEND").Total)
                ValesDespensa = 0

                ' A captured Cap1 is used directly, and a zero Cap1 yields no vouchers. The cap
                ' below still applies to the captured amount.
                If mCONCEPTOS("45").Capturado Then
                    If mCONCEPTOS("45").Cap1 <> 0 Then
                        ValesDespensa = mCONCEPTOS("45").Cap1
                    Else
                        ValesDespensa = 0
                    End If
                Else

                    If mTRABAJADORt.CategoriaFactor.Trim = "S" Then
                        ' Category "S" prorates a fixed period amount by days. For example, 1000 /
                        ' 15 days * 12 days = 800. mPERIODO.Dias must be nonzero for the result to
                        ' be finite.
                        ValesDespensa = (gPARAMS02.ValesDespensaSc / mPERIODOt.Dias) * Vacaciones
                    Else
                        Dim Porc As Double = gPARAMS02.ValesDespensaCp
                        ' Other categories get a percentage of the daily wage for each day.
                        ValesDespensa = mTRABAJADORt.SueldoDiario * Vacaciones * Porc
                    End If
                End If

                'CONTROL EN TOPE MAXIMO DE PAGO 
                If ValesDespensa > ValesDespensaT Then ValesDespensa = ValesDespensaT

                mCONCEPTOS("45").Total = ValesDespensa

                Dim ValesDespensaEx As Double
                ' Since the cap has already been applied, the exempt amount equals the total. That
                ' makes 45.Gravado come out as 0, and concept 49 holds the same amount as both its
                ' Total and its Exento.
                ValesDespensaEx = IIf(mCONCEPTOS("45").Total <= ValesDespensaT, mCONCEPTOS("45").Total, ValesDespensaT)
                mCONCEPTOS("49").Total = ValesDespensaEx
                mCONCEPTOS("49").Exento = ValesDespensaEx
                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("49").Exento

            End With

        Catch ex As Exception
            ' The worker key is added to the message so a failure can be traced to a specific
            ' employee.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADORt.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
