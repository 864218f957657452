' Computes one worker's payroll concept amounts, such as salary, seventh day, absences, leaves and
' disabilities, commissions and extra rooms, by reading and writing entries of one shared concept
' collection keyed by clave. Most functions follow one pattern: a captured concept takes Cap1 as
' days times SueldoDiario and records those days in a counter concept, or takes Cap2 or Cap3 as a
' ready amount, while an uncaptured concept reads its days back from that counter. Absence-type
' concepts are negated, and some functions also add their Total into PGR1. Because all state lives
' in the collection, p_02_SeptimoDia's computed path needs "01" to have run first, and the
' uncaptured paths need their counters already filled. Each function reports an exception with
' MessageBox and does not rethrow it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.GLOBALES

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

    Private OPERACION As String


#Region "SUELDOS"

    ''' <summary>
    ''' Regular salary, clave 01. It sets Total, Exento and Gravado on concept "01" and adds Total
    ''' into PGR1. The captured path is driven by Cap1 days or a Cap2 amount. The uncaptured path
    ''' derives days from DNOM or DVIG and may take the wage from the worker's vigencia data.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' PUERTO VALLARTA
        ' CLAVE    : 01
        ' SUELDOS	REGULARES	

        Try
            With mTRABAJADOR
                Dim cn As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO

                ' cn is the same collection object as mCONCEPTOS, so every change made through it
                ' is seen by the functions that run later.
                With cn("01")
                    ' Cap1 has priority over Cap2. If both are zero the salary is zero, and DNOM
                    ' is left unchanged.
                    If .Capturado Then
                        If .Cap1 <> 0 Then

                            cn("DNOM").Total = .Cap1    ' GUARDAR LOS DIAS PAGADOS PARA CALCULAR LAS PERCEPCIONES
                            .Total = mTRABAJADOR.SueldoDiario * .Cap1

                        ' Cap2 is taken as a final amount, with no multiplication by days.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If

                    Else

                        ' PagoVigencia "NO" pays the DNOM day count, and any other value pays the
                        ' DVIG count. The chosen count is written back into Cap1, so the stored
                        ' concept shows the days that were used.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = cn("DNOM").Total
                        Else
                            .Cap1 = cn("DVIG").Total
                        End If
                        ' The kardex is loaded before the movement check below, which runs against
                        ' the worker's data.
                        mTRABAJADOR.LoadKardexBasico()

                        ' REVISAMOS SI TIENE MOVIMIENTOS

                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, oPeriodo.TipoNomina.ToString.Trim) Then
                            ' The call receives the worker itself and is expected to fill
                            ' vig_sueldo_diario, which the next line reads.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, oPeriodo.TipoNomina.ToString.Trim)

                            ' In this branch Total is taken straight from vig_sueldo_diario, and
                            ' Cap1 days are not multiplied in here.
                            .Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            ' Example: SueldoDiario 250 with Cap1 of 7 days gives a Total of 1750.
                            .Total = mTRABAJADOR.SueldoDiario * .Cap1
                        End If

                    End If

                    ' With Exento at zero, Gravado always equals Total. The same rule holds in
                    ' every function below.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                    ' This accumulates rather than assigns, so running the function twice in one
                    ' calculation would add the salary to PGR1 twice.
                    cn("PGR1").Total += .Total
                End With

            End With
        Catch ex As Exception
            ' The error is only shown. Totals set before the failure stay in the collection, and
            ' the caller sees no exception.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh day, clave 02, computed only when the period Categoria begins with "S". The computed
    ''' path uses "01".Total, so p_01_Sueldo must run before it when movements exist.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' SEPTIMO DIA
        ' CLAVE		:  02     
        ' OPERACION	: :Septimo Dia = (1/6) Sueldo semanal 
        ' OBSERVACION (AGOSTO 2005): Septimo Dia = (0.1666) * SUELDO DIARIO
        Try
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS("02")

                ' Total is reset first, so any period whose Categoria does not start with "S" ends
                ' with a zero seventh day.
                .Total = 0

                ' Mid with start 1 and length 1 tests only the first character of Categoria.
                If Mid(oPeriodo.Categoria, 1, 1) = "S" Then

                    If .Capturado Then
                        If .Cap1 <> 0 Then

                            ' Captured days are paid at the full daily wage. Those days are also
                            ' added to DNOM, and SEPD is set to them.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' INCREMENTAR EN DIAS PAGADOS
                            mCONCEPTOS("DNOM").Total += .Cap1
                            mCONCEPTOS("SEPD").Total = .Cap1

                        ' Cap2 and then Cap3 are taken as ready amounts, in that order of
                        ' priority.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else
                        ' PagoVigencia "NO" copies SEPD.Cap1, and any other value copies
                        ' SEPD.Total. This only records Cap1; the amount below does not use it.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS("SEPD").Total
                        End If
                        mTRABAJADOR.LoadKardexBasico()

                        ' REVISAMOS SI TIENE MOVIMIENTOS
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, oPeriodo.TipoNomina.ToString.Trim) Then
                            ' Example: a "01" Total of 1750 times 0.1666 gives 291.55, close to
                            ' one sixth of the salary.
                            .Total = (mCONCEPTOS("01").Total * 0.1666)
                        Else
                            ' Example: SueldoDiario 300 divided by 6 is 50, and 50 times a DVIG
                            ' Total of 7 gives 350.
                            .Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total
                        End If
                    End If
                    ' These lines sit inside the "S" test, so for other categories Exento and
                    ' Gravado keep whatever values they held before.
                    mCONCEPTOS("02").Exento = 0
                    mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence, clave 02A, is a deduction. Example: Cap1 of 2 days with SueldoDiario
    ''' 300 gives a Total of -600, and DIASF is set to 2.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' FALTA INJUSTIFICADA		
        ' CLAVE		:  02A
        ' OPERACION	: = FALTAS INJUSTIFICADAS * SUELDO DIARIO
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)

                    ' Cap2 and Cap3 are stored exactly as entered, with no sign change, so a
                    ' deduction entered as an amount must already be negative.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' When the concept is not captured, the day count comes from DIASF, which must
                    ' be filled before this call.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness disability, clave 02B, negated like 02A, with its days kept in DINCAP. Cap2
    ''' and Cap3 are stored as entered, without a sign change.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' INCAPACIDAD X ENF. GENERAL  	
        ' CLAVE		:  02B
        ' OPERACION	: INCAPACIDADES X ENFERMEDAD * SUELDO DIA * 1	

        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' DINCAP supplies the days for the uncaptured path, and Cap1 mirrors them.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability, clave 02C, has the same negative days-times-wage rule, with its
    ''' counter in DIASM. For example, 3 days at 200 gives -600.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' INCAPACIDAD X MATERNIDAD    	
        ' CLAVE		:  02C
        ' OPERACION	: INCAPACIDADES X MATERNIDAD * SUELDO DIA * 1

        Try
            With mCONCEPTOS("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' DIASM is read for both Cap1 and the deduction, so a zero count gives a Total
                    ' of zero.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk disability, clave 02D, is a negative deduction whose captured days are recorded in
    ''' DIAST.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' INCAPACIDAD X RIESGO DE TRABAJO
        ' CLAVE		:  02D
        ' OPERACION	: INCAPACIDADES X RIESGO DE TRABAJO * SUELDO DIA * 1
        Try
            With mCONCEPTOS("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' The uncaptured path recomputes the amount from DIAST times SueldoDiario and
                    ' negates it.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid solidarity leave, clave 02E, is deducted as days times daily wage, with its counter
    ''' in DIASO.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' PERMISO SOLIDARIO
        ' CLAVE     :   02E
        ' PERMISO SOLIDARIO SIN GOCE DE SUELDO
        ' Dias de perm. solidario x sueldo diario
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                Else
                    ' DIASO supplies the days when nothing was captured for 02E.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave, clave 02F, is deducted as days times daily wage, with its counter in DIASP.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' PERMISO SIN SUELDO
        ' CLAVE     :   02F
        ' PERMISO SIN SUELDO
        ' Dias de permiso sin sueldo x sueldo diario
        Try
            With mCONCEPTOS("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' DIASP supplies the days when nothing was captured for 02F.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals, clave 02G, are deducted as Cap1 days times SueldoDiario, with the days
    ''' recorded in DIASR.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' RETARDOS
        ' CLAVE     :   02G
        ' RETARDOS
        ' DIAS DE RETARDOS X SUELDO DIARIO
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                Else
                    ' DIASR supplies the days when nothing was captured for 02G.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension, clave 02H, is deducted as days times SueldoDiario, with its counter in DIASS.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' SUSPENDIDO
        ' CLAVE     :   02H
        ' SUSPENDIDOS
        ' DIAS DE SUSPENDIDO X SUELDO DIARIO
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' DIASS supplies the days when nothing was captured for 02H.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid leave, clave 02I, stays positive: days times SueldoDiario with no negation, and the
    ''' days are recorded in DIASC. For example, 2 days at 300 gives 600.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' PERMISO CON SUELDO
        ' CLAVE     :   02I
        ' PERMISO CON SUELDO
        ' Dias de permiso x suieldo diario
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario


                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' DIASC supplies the days when nothing was captured for 02I.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest day worked during vacation, clave 02J, is paid positive as days times SueldoDiario,
    ''' with its days in DIASX. Unlike p_02J_DESCANSO_X_VAC, it adds nothing to PGR1.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' DESCANSO X VACACIONES
        ' CLAVE     :   02J
        ' DESCANSO TRABAJADO POR DISFRUTE DE VAC.
        ' DIAS DE DESCANSO x SUELDO DIARIO
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same "02J" concept as p_02J_DescansoXVac, so whichever of the two runs last
    ''' decides its Total. Here a captured Cap1 is taken as an amount, not as days, and the result
    ''' is added to PGR1.
    ''' </summary>
    Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' The uncaptured path matches p_02J_DescansoXVac: DIASX days times
                    ' SueldoDiario.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)
                End If

                ' Adding to PGR1 happens on both paths, including a captured zero.
                mCONCEPTOS("PGR1").Total += .Total

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clave 02K takes only a captured Cap1 amount. When the concept is not captured, Total keeps
    ''' whatever value it already held, and that value is still added to PGR1.
    ''' </summary>
    Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02K")

                If .Capturado Then
                    .Total = .Cap1
                End If

                mCONCEPTOS("PGR1").Total += .Total

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Justified absence, clave 02L, is also negated. Example: 1 day at 300 gives -300, and DIASJ
    ''' is set to 1.
    ''' </summary>
    Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' FALTA JUSTIFICADA
        ' CLAVE     :   02L
        ' OPERACION :  FALTAS JUSTIFICADAS * SUELDO DIA
        Try
            With mCONCEPTOS("02L")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASJ").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' DIASJ supplies the days when nothing was captured for 02L.
                    .Cap1 = mCONCEPTOS("DIASJ").Total
                    .Total = (mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario) * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave, clave 02P, stays positive. A captured Cap1 is the final amount, while the
    ''' uncaptured path multiplies DPXP days by SueldoDiario. Cap2 and Cap3 are ignored, and nothing
    ''' is added to PGR1.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' PERMISO PATERNIDAD   	
        ' CLAVE		:  02P
        ' OPERACION	: PERMISOS PATERNIDAD * SUELDO DIARIO * 1	

        Try
            With mCONCEPTOS("02P")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PAGOS ADICIONALES"

    ''' <summary>
    ''' Commissions, clave 03, use no Capturado test. The first nonzero of Cap1, Cap2 or Cap3
    ''' becomes the Total.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' COMISIONES
        ' CLAVE     :   03
        Try
            With mCONCEPTOS

                ' If all three are zero, Total is not reset and keeps its prior value, which is
                ' still added to PGR1.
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
    ''' Extra rooms, clave 04: Cap1 is a count multiplied by gPARAMS02.CuartosExtras, and Cap2 is
    ''' added on top. Example: 3 rooms at 150 plus a Cap2 of 100 gives 550.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    ' When Cap1 is zero, Total is not reset before Cap2 is added, so Cap2 adds to
                    ' the Total the concept already held.
                    If Not .Item("04").Cap1 = 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If

                ' An uncaptured 04 adds its existing Total to PGR1 unchanged.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
