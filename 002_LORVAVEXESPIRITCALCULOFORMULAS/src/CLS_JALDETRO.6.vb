' Each method computes one payroll concept in the caller's concept collection, which is keyed by
' code strings. It writes the concept's Total, Exento and Gravado. A captured value usually wins,
' taken from Cap1 or from the first nonzero of Cap1, Cap2 and Cap3; otherwise the amount comes
' from balances, other concepts, incapacity rows or worker salary data. Several methods add into
' the accumulator concepts PGR1, EX46 and EX49, and nothing here resets them, so each method
' should run once per calculation. Order matters: 44Z consumes and zeroes 44, 44A and 28, and 46A
' writes the non-captured totals that 46B to 46D later split. Any exception is shown in a message
' box tagged with the method name, and values written before the failure stay in the collection.
Imports LORVAVEX.Minetra_Logic.FUNCIONES
Imports LORVAVEX.Minetra.Funciones
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DAO.FUNCIONES

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 43 takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; if all
    ''' three are zero, the Total already on the concept is kept. That Total is then added into
    ''' PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                'CALCULO DEL TOTAL Y GRAVADO O EXENTO DEL CONCEPTO 
                .Item("PGR1").Total += .Item("43").Total
                ' Exento is forced to 0, so the whole Total is taxable; for example, a Total of
                ' 500 gives Gravado 500.
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44 from captured figures when Capturado is set, otherwise from the balance
    ''' stored under key 54 in mSALDOS. The result is kept out of both the exempt and the taxable
    ''' split.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_CONCEPTO
        Dim mCOL As CLS_COLLECTION_CONCEPTOS

        Try
            mCOL = mANUALES
            mCON = mCONCEPTOS("44")
            ' When captured, the first nonzero of Cap1, Cap2 and Cap3 wins, and all three at zero
            ' give 0. For example, Cap1 0, Cap2 120 and Cap3 80 give 120.
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                ' When no balance exists for key 54, the Total is left as it was rather than reset
                ' to 0.
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCON.Total = mSALDOS.Item("54").Saldo
                End If
            End If
            ' Both Exento and Gravado are zeroed, so this amount feeds neither the exempt nor the
            ' taxable side.
            mCON.Exento = 0
            mCON.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as p_44_DevolucionFondoAhorroTrabajador, but it writes concept 44A and falls back
    ''' to the balance under key 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_CONCEPTO
        Dim mCOL As CLS_COLLECTION_CONCEPTOS

        Try
            mCOL = mANUALES
            mCON = mCONCEPTOS("44A")
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                ' A missing 54A balance leaves the existing Total of 44A untouched.
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mCON.Total = mSALDOS.Item("54A").Saldo
                End If
            End If
            mCON.Exento = 0
            mCON.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes only the Total of concept 43, either from the captures or from concepts 54 and 71.
    ''' Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_CONCEPTO
        Try

            mCON = mCONCEPTOS("43")
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                ' Division binds tighter than subtraction, so only concept 71's Total is halved.
                ' For example, an AcumuladoAnual of 1000 and a 71 Total of 200 give 1000 - 100 =
                ' 900.
                mCON.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_43_LiquidacionFondoAhorroTrabajador but stored in 43A. The fallback reads
    ''' exactly the same 54 and 71 values, so both concepts get the same amount when neither is
    ''' captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_CONCEPTO
        Try

            mCON = mCONCEPTOS("43A")
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                mCON.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44Z gathers 44, 44A and 28 into one amount and then zeroes those three totals. It
    ''' must therefore run after they are computed, and the amount then appears once, under 44Z.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When captured with all three captures at zero, no branch assigns, and the
                ' previous Total of 44Z stays.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 at 300, 44A at 300 and 28 at 50 give 650.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are zeroed even when 44Z was captured, so their amounts are dropped
                ' rather than moved in that case.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from the days worked in the period. The amount is capped by a monthly
    ''' limit built from the UMA or the minimum wage, prorated to those days. The capped amount is
    ''' recorded as exempt and also copied into EX49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mNUM_INCAPACIDAD As Double
        Dim mCON_FIO, mDIAS, mTOPE, mGRAN, mIMPO, mTEMP, mFACTOR, mUma_ValeDespensa, mTOPE_DIAS As Double
        Dim mCOL, mSALDOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTB_INC As System.Data.DataTable
        Dim mAFE_INI, mAFE_FIN, mFECHA As Date
        Dim mCONT, mNUM_DIA, mDIAS_MES As Integer
        Dim mVALOR_UMA As Double
        Dim mCON As CLS_CONCEPTO
        Dim mROW, mROWS() As System.Data.DataRow
        Dim mWHERE, mCLA_TRA As String
        Dim mTRA As CLS_TRABAJADORc

        Try

            Dim mPER As CLS_PERIODO = mPERIODO
            mTRA = mTRABAJADOR
            mCOL = mCONCEPTOS
            mNUM_INCAPACIDAD = 1

            ' Days of the month containing the period start, for example 29 for a February in a
            ' leap year. This is the divisor for both prorations below.
            mDIAS_MES = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            'ESTE CALCULO SE HACE PARA TODOS POSTERIOR SE FILTRA
            mDIAS = mCOL("DVIG").Total + mCOL("DVAC").Total + mCOL("DFXV").Total + _
            mCOL("DPEND").Total + mCOL("DIASC").Total
            '---------------------------------------------------------------
            '-----------SE CONSIDERA INCAPACIDAD Y LOS ANEXOS-------------
            If Not Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then mDIAS -= mCOL("DINCAP").Total + mCOL("DIASM").Total + mCOL("DIAST").Total '*** EVENTUAL _ ASIMILADO
            ' Only worker types whose first letter is not "S" lose the DINCAP, DIASM and DIAST
            ' days above. The six deductions from here on apply to every type. If mDIAS ends at 0,
            ' the limit and so the amount become 0.
            mDIAS -= mCOL("DIASF").Total
            mDIAS -= mCOL("DIASJ").Total
            mDIAS -= mCOL("DIASP").Total
            mDIAS -= mCOL("DIASR").Total
            mDIAS -= mCOL("DIASS").Total
            mDIAS -= mCOL("DIASX").Total
            '------------------------------------------------------------
            mVALOR_UMA = IIf(mTRA.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '--------------- LIMITE ---------------------
            mTOPE = mVALOR_UMA * 30.4
            '--------------- REDONDEO DEL LIMITE --------
            If mTOPE - Decimal.Truncate(mTOPE) > 0.5 Then
                ' Only a fraction strictly above .5 rounds up, and exactly .5 truncates. For
                ' example, 3055.5 gives 3055 and 3055.6 gives 3056.
                mTOPE = Decimal.Truncate(mTOPE) + 1
            Else
                mTOPE = Decimal.Truncate(mTOPE)
            End If
            '------------------------------------------
            '--------------- LIMITE x DIAS --------
            mTOPE = mTOPE / mDIAS_MES * mDIAS
            '--------------- REDONDEO LIMITE x DIAS------
            If mTOPE - Decimal.Truncate(mTOPE) > 0.5 Then
                ' Worked case: a daily value of 100.5 gives 3055.2, rounded to 3055. In a 31-day
                ' month with 15 days, that becomes 3055 / 31 * 15 = 1478.23, rounded to 1478.
                mTOPE = Decimal.Truncate(mTOPE) + 1
            Else
                mTOPE = Decimal.Truncate(mTOPE)
            End If


            ' A captured amount takes Cap1 only, is treated as fully exempt and bypasses the
            ' limit. Gravado is not written in this branch.
            If mCONCEPTOS("45").Capturado Then
                mCONCEPTOS("45").Total = mCONCEPTOS("45").Cap1
                mCONCEPTOS("45").Exento = mCONCEPTOS("45").Cap1

                ' EX49 is assigned, not accumulated, so it holds just this concept's exempt
                ' amount.
                mCONCEPTOS("EX49").Total = mCONCEPTOS("45").Total

            Else
                mIMPO = 0
                mCONCEPTOS("45").Total = 0
                mFACTOR = 0
                If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then '*** EVENTUAL _ ASIMILADO
                    ' Type "S" workers get a fixed ValesDespensaSc amount prorated by days. For
                    ' example, 1000 in a 30-day month with 15 days gives 500.
                    mFACTOR = gPARAMS02.ValesDespensaSc
                    mIMPO = mFACTOR / mDIAS_MES * mDIAS
                Else
                    mFACTOR = gPARAMS02.ValesDespensaCp
                    ' Other types get a share of pay: SueldoDiario 200, 15 days and a factor of
                    ' 0.1 give 300.
                    mIMPO = mTRA.SueldoDiario * mDIAS * mFACTOR
                End If

                '*****************************************************************
                '----------REDONDEO IMPORTE CALCULADO -----------
                If mIMPO - Decimal.Truncate(mIMPO) > 0.5 Then
                    ' Uses the same over-.5 rounding as the limit, so the amount and the limit are
                    ' compared as whole numbers.
                    mIMPO = Decimal.Truncate(mIMPO) + 1
                Else
                    mIMPO = Decimal.Truncate(mIMPO)
                End If

                '-------------- SI IMPORTE CALCUA. > LIMITE ==> IMPORTE = LIMITE 
                If mIMPO > mTOPE Then mIMPO = mTOPE

                ' mIMPO was capped just above, so the Total never exceeds mTOPE.
                mCONCEPTOS("45").Total = mIMPO

                ' Because Total is at most mTOPE here, mCON_FIO equals Total, and Gravado comes
                ' out as 0.
                mCON_FIO = IIf(mCONCEPTOS("45").Total <= mTOPE, mCONCEPTOS("45").Total, mTOPE)
                mCONCEPTOS("45").Exento = mCON_FIO
                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCON_FIO

                ' EX49 receives the exempt part only.
                mCONCEPTOS("EX49").Total = mCON_FIO
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 46 runs only when the Subsidio_Incap parameter is nonzero. Cap1 counts days at 40
    ''' percent of SueldoDiario, Cap2 counts days at the full SueldoDiario, and Cap3 is a direct
    ''' amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Try

            mCOL = mCONCEPTOS
            mTRA = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap Then
                If mCOL("46").Cap1 <> 0 Then
                    ' Example: SueldoDiario 250 and Cap1 3 give 250 * 0.4 * 3 = 300. With all
                    ' captures at zero, the prior Total is kept.
                    mCOL("46").Total = mTRA.SueldoDiario * 0.4 * mCOL("46").Cap1
                ElseIf mCOL("46").Cap2 <> 0 Then
                    mCOL("46").Total = mTRA.SueldoDiario * mCOL("46").Cap2
                ElseIf mCOL("46").Cap3 <> 0 Then
                    mCOL("46").Total = mCOL("46").Cap3
                End If

                ' A Subsidio_Incap equal to 1 makes the whole Total taxable. Any other nonzero
                ' value makes it fully exempt.
                mCOL("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCOL("46").Total)
                mCOL("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCOL("46").Total, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless 46A is captured, reads the worker's first incapacity row. It splits the amount by
    ''' tipo and worker group into 46A (40 percent), 46B (60 percent), 46C (AT or RT) and 46D (POS,
    ''' ENL, PRE or MAT). Only 46A is then made exempt and added to EX46.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDURACION As Integer
        Dim mTIPO, mCLASIFICACION As String
        Dim mIMPORTE40D, mIMPORTE60D, mIMPRT100RT, mIMPRT100MAT As Double
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mROWS() As System.Data.DataRow
        Dim mROW As System.Data.DataRow
        Dim mCLA_TRA As String
        Dim mTRA As CLS_TRABAJADORc
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            mTRA = mTRABAJADOR
            ' A captured 46A takes Cap1 and leaves 46B to 46D as they already are.
            If mCOL.Item("46A").Capturado Then
                mCOL.Item("46A").Total = mCOL.Item("46A").Cap1
            Else
                ' Single quotes in the key are doubled so the DataTable.Select filter still parses
                ' when a key contains an apostrophe.
                mCLA_TRA = "(CLAVE_TRABAJADOR = '" & mTRA.Clave.Trim.Replace("'", "''") & "')"
                mROWS = gdtINCAPACIDADESANTI.Select(mCLA_TRA)
                If mROWS.Length > 0 Then
                    ' Only the first matching row is used, even if the worker has several.
                    mROW = mROWS(0)
                    mDURACION = mROW.Item("duracion")
                    mTIPO = mROW.Item("tipo")
                    mCLASIFICACION = mROW.Item("clasificacion")

                    mIMPORTE40D = 0
                    mIMPORTE60D = 0
                    mIMPRT100RT = 0
                    mIMPRT100MAT = 0

                    If mTIPO.Trim = "EG" Then
                        If Mid(mCLASIFICACION, 1, 1) = "2" Then
                            ' For an EG row whose clasificacion starts with "2", durations over 3
                            ' lose 3 days, so 7 becomes 4. Durations of 3 or less are kept as they
                            ' are.
                            If mDURACION > 3 Then mDURACION = mDURACION - 3
                        End If
                    End If

                    ' Only a TipoFactor equal to one of the listed codes counts as in the
                    ' group.
                    If InStr(",CB,CC,CD,CE,SA,", "," & mTRA.TipoFactor.Trim & ",") Then
                        ' In the listed group, EG splits SueldoDiario into 40 and 60 percent
                        ' shares. For example, SueldoDiario 300 over 4 days gives 480 for 46A and
                        ' 720 for 46B.
                        If mTIPO.Trim = "EG" Then
                            mIMPORTE40D = mTRA.SueldoDiario * mDURACION * 0.4
                            mIMPORTE60D = mTRA.SueldoDiario * mDURACION * 0.6
                            mIMPRT100RT = 0
                            mIMPRT100MAT = 0
                        ElseIf mTIPO.Trim = "AT" Or mTIPO.Trim = "RT" Then
                            mIMPORTE40D = 0
                            mIMPORTE60D = 0
                            ' AT and RT are paid at the full SueldoIntegrado per day, in both
                            ' branches.
                            mIMPRT100RT = mTRA.SueldoIntegrado * mDURACION
                            mIMPRT100MAT = 0
                        ElseIf mTIPO.Trim = "POS" Or mTIPO.Trim = "ENL" Or mTIPO.Trim = "PRE" Or mTIPO.Trim = "MAT" Then
                            mIMPORTE40D = 0
                            mIMPORTE60D = 0
                            mIMPRT100RT = 0
                            mIMPRT100MAT = mTRA.SueldoIntegrado * mDURACION
                        End If
                    Else
                        If mTIPO.Trim = "EG" Then
                            mIMPORTE40D = 0
                            ' Outside the group, EG pays only the 60 percent share, based on
                            ' SueldoIntegrado rather than SueldoDiario, so 46A gets 0.
                            mIMPORTE60D = mTRA.SueldoIntegrado * mDURACION * 0.6
                            mIMPRT100RT = 0
                            mIMPRT100MAT = 0
                        ElseIf mTIPO.Trim = "AT" Or mTIPO.Trim = "RT" Then
                            mIMPORTE40D = 0
                            mIMPORTE60D = 0
                            mIMPRT100RT = mTRA.SueldoIntegrado * mDURACION
                            mIMPRT100MAT = 0
                        ElseIf mTIPO.Trim = "POS" Or mTIPO.Trim = "ENL" Or mTIPO.Trim = "PRE" Or mTIPO.Trim = "MAT" Then
                            mIMPORTE40D = 0
                            mIMPORTE60D = 0
                            mIMPRT100RT = 0
                            mIMPRT100MAT = mTRA.SueldoIntegrado * mDURACION
                        End If
                    End If
                End If

                '-----------------------------------------------------------------
                mCOL.Item("46A").Total = mIMPORTE40D
                ' When not captured, all four totals are overwritten. A missing row or an
                ' unrecognised tipo writes zeros, because the amount locals start at 0.
                mCOL.Item("46B").Total = mIMPORTE60D
                mCOL.Item("46C").Total = mIMPRT100RT
                mCOL.Item("46D").Total = mIMPRT100MAT

            End If

            ' 46A is fully exempt and is added into EX46. EX46 is not reset here, so a repeated
            ' call adds it again.
            mCOL.Item("46A").Exento = mCOL.Item("46A").Total
            mCOL.Item("46A").Gravado = 0
            mCON = mCOL.Item("EX46")
            mCON.Total = mCON.Total + mCOL.Item("46A").Exento

        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 46B is not captured, the Total used is whatever p_46A_INCAPACIDAD_AL_40 wrote, so this
    ''' method depends on that one running first. The whole amount is exempt and is added into EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("46B").Capturado Then
                mCOL.Item("46B").Total = mCOL.Item("46B").Cap1
            End If
            mCOL.Item("46B").Exento = mCOL.Item("46B").Total
            mCOL.Item("46B").Gravado = 0
            '*******************************************************
            mCON = mCOL.Item("EX46")
            mCON.Total = mCON.Total + mCOL.Item("46B").Exento

        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 46C: Cap1 when captured, otherwise the Total left by
    ''' p_46A_INCAPACIDAD_AL_40. The amount is fully exempt and is accumulated into EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("46C").Capturado Then
                mCOL.Item("46C").Total = mCOL.Item("46C").Cap1
            End If
            mCOL.Item("46C").Exento = mCOL.Item("46C").Total
            mCOL.Item("46C").Gravado = 0
            '*******************************************************
            mCON = mCOL.Item("EX46")
            mCON.Total = mCON.Total + mCOL.Item("46C").Exento
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 46D, whose non-captured Total also comes from p_46A_INCAPACIDAD_AL_40. The
    ''' amount is fully exempt and is added into EX46.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("46D").Capturado Then
                mCOL.Item("46D").Total = mCOL.Item("46D").Cap1
            End If
            mCOL.Item("46D").Exento = mCOL.Item("46D").Total
            mCOL.Item("46D").Gravado = 0
            '*******************************************************
            mCON = mCOL.Item("EX46")
            mCON.Total = mCON.Total + mCOL.Item("46D").Exento
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 46E follows the same exempt-and-accumulate pattern into EX46. p_46A_INCAPACIDAD_AL_40 never
    ''' writes 46E, so when it is not captured the Total already present is used.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("46E").Capturado Then
                mCOL.Item("46E").Total = mCOL.Item("46E").Cap1
            End If
            mCOL.Item("46E").Exento = mCOL.Item("46E").Total
            mCOL.Item("46E").Gravado = 0
            '*******************************************************
            mCON = mCOL.Item("EX46")
            mCON.Total = mCON.Total + mCOL.Item("46E").Exento
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 47 takes Cap1 when captured, otherwise it keeps its existing Total. The amount is
    ''' added into PGR1 and left fully taxable.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try

            mCOL = mCONCEPTOS
            If mCOL.Item("47").Capturado Then
                mCOL.Item("47").Total = mCOL.Item("47").Cap1
            End If
            mCON = mCOL.Item("PGR1")
            mCON.Total = mCON.Total + mCOL.Item("47").Total
            mCOL.Item("47").Exento = 0
            mCOL.Item("47").Gravado = mCOL.Item("47").Total - mCOL.Item("47").Exento

        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 48 uses the same captured-or-existing Total. The amount is added into PGR1, and
    ''' because Exento is 0, Gravado equals the Total.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try

            mCOL = mCONCEPTOS
            If mCOL.Item("48").Capturado Then
                mCOL.Item("48").Total = mCOL.Item("48").Cap1
            End If
            mCON = mCOL.Item("PGR1")
            mCON.Total = mCON.Total + mCOL.Item("48").Total
            mCOL.Item("48").Exento = 0
            mCOL.Item("48").Gravado = mCOL.Item("48").Total - mCOL.Item("48").Exento
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Y follows the same rule, and the amount is accumulated into PGR1. A repeated call
    ''' adds it to PGR1 again.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("49Y").Capturado Then
                mCOL.Item("49Y").Total = mCOL.Item("49Y").Cap1
            End If
            mCON = mCOL.Item("PGR1")
            mCON.Total = mCON.Total + mCOL.Item("49Y").Total
            mCOL.Item("49Y").Exento = 0
            mCOL.Item("49Y").Gravado = mCOL.Item("49Y").Total - mCOL.Item("49Y").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z likewise takes Cap1 when captured, is added into PGR1 and is treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim mCON As CLS_CONCEPTO
        Try
            mCOL = mCONCEPTOS
            If mCOL.Item("49Z").Capturado Then
                mCOL.Item("49Z").Total = mCOL.Item("49Z").Cap1
            End If
            mCON = mCOL.Item("PGR1")
            mCON.Total = mCON.Total + mCOL.Item("49Z").Total
            mCOL.Item("49Z").Exento = 0
            mCOL.Item("49Z").Gravado = mCOL.Item("49Z").Total - mCOL.Item("49Z").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function
End Class
