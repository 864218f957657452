' Computes one worker's payroll concept amounts for a pay period. Every function reads and writes
' entries of the shared concept collection, keyed by codes such as "01", "DNOM" or "PGR1". Each
' result comes either from values typed in by hand (Capturado, where Cap1 is a day count and Cap2
' or Cap3 an amount) or from day counts kept in auxiliary concept totals, multiplied by the
' worker's daily salary. The order of calls matters: p_01_Sueldo sets DNOM, which p_02_SeptimoDia
' then adds to, and p_02_SeptimoDia also reads the "01" total. None of the functions assigns a
' return value, so every effect goes through the collection, and errors are shown in a message box
' instead of being raised.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.ESPIRIT_LOGIC
Imports LORVAVEX.ESPIRIT.CONECTION
Imports LORVAVEX.ESPIRIT.GenericCollection
Imports LORVAVEX.ESPIRIT.ADMIN
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.BASICO
Imports LORVAVEX.ESPIRIT.GENERALES

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO
#Region " PROPIEDADES "
    'TIPO DE OPERACION 
    Private OPERACION As String

#End Region

#Region " EDICI"

    ''' <summary>
    ''' Sets the base salary concept "01" and adds it to the PGR1 accumulator. Example: with
    ''' SueldoDiario 300 and a captured Cap1 of 7 days, DNOM.Total becomes 7 and "01".Total becomes
    ''' 2100.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim LCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO


                ' A captured Cap1 is a day count and wins over Cap2. A captured Cap2 is taken as a
                ' finished amount. Only the day-count branch records the days in DNOM.
                If LCONCEPTOS("01").Capturado Then
                    If LCONCEPTOS("01").Cap1 <> 0 Then ' DIAS
                        ' DNOM is assigned here, not added to. p_02_SeptimoDia adds its days to
                        ' DNOM afterwards, so running it before this function would have its days
                        ' overwritten.
                        LCONCEPTOS("DNOM").Total = LCONCEPTOS("01").Cap1
                        LCONCEPTOS("01").Total = .SueldoDiario * LCONCEPTOS("01").Cap1
                    ElseIf LCONCEPTOS("01").Cap2 <> 0 Then
                        LCONCEPTOS("01").Total = LCONCEPTOS("01").Cap2
                    Else
                        LCONCEPTOS("01").Total = 0
                    End If
                Else
                    ' When nothing was captured, the days come from the DNOM total if PagoVigencia
                    ' is "NO", and from the DVIG total otherwise. They are stored back into Cap1
                    ' so the day count used is visible on the concept.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        LCONCEPTOS("01").Cap1 = LCONCEPTOS("DNOM").Total
                    Else
                        LCONCEPTOS("01").Cap1 = LCONCEPTOS("DVIG").Total
                    End If

                    ' The kardex is loaded before the validity check, which runs against the
                    ' worker's company key and the period's payroll type.
                    .LoadKardexBasico()
                    If .GetValidaSueldosVigenciaMovimiento(.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) Then
                        ' When the check passes, the total is not days times salary. It is read
                        ' from vig_sueldo_diario right after this call, so the call has to come
                        ' first.
                        .MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                        LCONCEPTOS("01").Total = .vig_sueldo_diario
                    Else
                        LCONCEPTOS("01").Total = .SueldoDiario * LCONCEPTOS("01").Cap1
                    End If

                End If

                ' Nothing is exempt here, so Gravado always equals Total, including a zero or
                ' negative Total.
                LCONCEPTOS("01").Exento = 0
                LCONCEPTOS("01").Gravado = LCONCEPTOS("01").Total - LCONCEPTOS("01").Exento

                ' The total is added to PGR1, not assigned to it. Running this function twice in
                ' one calculation would count the salary twice in PGR1.
                LCONCEPTOS("PGR1").Total += LCONCEPTOS("01").Total

            End With
        Catch ex As Exception
            ' The exception is swallowed after the message. Any concept fields already written
            ' before the failure keep their new values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay, computed only for periods whose category starts with "S". It depends on
    ''' p_01_Sueldo having already set the "01" total.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02")
            ' Total is reset first, so for categories not starting with "S" the concept ends at 0.
            ' In that case Exento and Gravado are left untouched.
            CONCEPTO.Total = 0

            If Mid(PERIODO.Categoria, 1, 1) = "S" Then
                If CONCEPTO.Capturado Then
                    ' A captured Cap1 is a day count. It is paid at the daily salary, added to
                    ' DNOM (which then covers both salary and seventh days), and copied into
                    ' SEPD.Total.
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += CONCEPTO.Cap1
                        mCONCEPTOS("SEPD").Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If
                Else
                    ' With nothing captured, the day count is copied from SEPD.Cap1 when
                    ' PagoVigencia is "NO", and from SEPD.Total otherwise. That day count only
                    ' fills Cap1 and is not used in the totals below.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    mTRABAJADOR.LoadKardexBasico()
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) Then
                        ' In the validity branch the seventh day is 0.1666 of the salary total.
                        ' For example, a "01" total of 2100 gives 349.86.
                        CONCEPTO.Total = mCONCEPTOS("01").Total * 0.1666
                    Else
                        ' Otherwise it is one sixth of the daily salary per DVIG day. For example,
                        ' SueldoDiario 300 and 6 DVIG days give (300 / 6) * 6 = 300.
                        CONCEPTO.Total = ((mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total)
                    End If

                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Unjustified absences, a deduction that shares its shape with 02B through 02H and 02L. A
    ''' captured Cap1 counts days, which are recorded in the auxiliary DIASF concept and charged as
    ''' a negative amount. Example: 2 days at 300 gives -600.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02A")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' With nothing captured, the days are read back from DIASF, so the result depends
                ' on whatever set that total before this call.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            ' Unlike the salary concepts, this deduction is not added to PGR1.
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with the days kept in DINCAP. A captured day
    ''' count overwrites DINCAP before it is charged negatively.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02B")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                CONCEPTO.Total = (mCONCEPTOS("DINCAP").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIASM.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02C")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASM").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIAST.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02D")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                CONCEPTO.Total = (mCONCEPTOS("DIAST").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIASO.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02E")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASO").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIASP.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02F")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASP").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIASR. A captured Cap1 is still
    ''' treated as a number of days at the full daily salary.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02G")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASR").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same negative day-based pattern, with the days kept in DIASS.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02H")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASS").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same day-based pattern, with the days kept in DIASC, but the amount stays positive. Example:
    ''' 3 days at 300 gives 900. The result is not added to PGR1.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02I")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario)
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASC").Total) * (mTRABAJADOR.SueldoDiario)
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Positive day-based amount for concept 02J, with the days kept in DIASX. p_02J_DESCANSO_X_VAC
    ''' also writes 02J, so whichever of the two runs last sets its Total.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02J")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario)
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASX").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASX").Total) * (mTRABAJADOR.SueldoDiario)
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Another calculation for 02J. Here a captured Cap1 is taken as a finished amount, not as
    ''' days, and the result is added to PGR1.
    ''' </summary>
    Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("02J").Capturado Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    ' With nothing captured, the days come from DIASX. Example: 2 days at 300
                    ' gives 600.
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * TRABAJADOR.SueldoDiario
                End If

                ' PGR1 is updated before Exento and Gravado are set; the order has no effect
                ' because PGR1 only uses Total.
                .Item("PGR1").Total += .Item("02J").Total

                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total. Otherwise Total keeps whatever value it already had,
    ''' and that value is still added to PGR1.
    ''' </summary>
    Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total += .Item("02K").Total

                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Justified absences, using the same negative pattern with the days kept in DIASJ.
    ''' </summary>
    Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02L")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASJ").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASJ").Total
                CONCEPTO.Total = (mCONCEPTOS("DIASJ").Total) * (mTRABAJADOR.SueldoDiario) * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Days paid in excess. A captured Cap1 is charged as negative days at the daily salary, and
    ''' Cap2 is taken as a finished amount. This concept records no auxiliary day count and ignores
    ''' Cap3.
    ''' </summary>
    Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02M")

            ' When nothing is captured, Total is left as it was, and Gravado is still recomputed
            ' from it.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Paternity leave. A captured Cap1 is a finished amount. Otherwise the DPXP day total is paid
    ''' at the daily salary, for example 5 days at 300 gives 1500.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02P")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                CONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Commissions do not check Capturado. The first non-zero value among Cap1, Cap2 and Cap3
    ''' becomes the total.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' If all three captures are zero, Total keeps its previous value, and that value
                ' is still added to PGR1 below.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' Like the salary concept, commissions accumulate into PGR1 with +=, so a repeated
                ' call adds them again.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
